Imports System.IO
Imports System.Reflection

Namespace Pelvera.ReportViewer.Manager
'===============================================================================
'   Frm Name      :    ExportOptions
'   Using For     :    Export the options.
'   Event Trigr   :    Form Load
'   Form Used     :    Export Options
'   Created Date  :    10th Sep 2006
'===============================================================================
Partial Friend Class ExportOptions

#Region "Variables Declarations"

    Private m_ReportManager As Main

    Private ModuleName As String = "Pelvera RVM - frmExportOptions"

    Private OpenFileName As String = ""

    'Header table name built from the report name
    Private m_MacroFileName As String = ""
    'Default table name used for MDB export
    Private m_DefaultTableName As String = ""

    'Default export path of the generated reports
    Private m_ExportPath As String = ""
    'Initial report name used as the default file name
    Private m_InitReportName As String = ""

#End Region

#Region "New Method"
    ''' <summary>
    ''' Every handler and helper calls into reportManager, so it must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal reportManager As Main)
        InitializeComponent()

        'Make the reference of reportmanager object passed from the class to the form level object
        Me.m_ReportManager = reportManager
    End Sub
#End Region

#Region "Form Load"
    Private Sub ExportOptions_Load(ByVal sender As Object, ByVal e As EventArgs) _
     Handles MyBase.Load

        Try

            ' Both arguments are empty here, so the defaults come from the report manager's
            ' settings and the main form's report headers.
            Me.LoadExportDetails("", "")

        Catch ex As Exception
            ' Load errors are only logged. The dialog still opens with whatever fields were filled
            ' before the failure.
            m_ReportManager.WriteToLog(ModuleName, MethodInfo.GetCurrentMethod.Name,
                                     Err.Number.ToString, ex.Message)
        End Try


    End Sub
#End Region

#Region "OK Click Method"

    ''' <summary>
    ''' To perform OK button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdOk.Click
#Region "Variables Declaration"
        'Holds the value of the export path
        Dim exportPath As String = ""
        'Holds the full path of the exported file to save
        Dim exportFullName As String = ""
        'Holds the file name saved for exporting
        Dim fileName As String = ""
        'Holds the file format selected for exporting
        Dim formatType As String = ""

        Dim i As Integer
        'Defines the characters to be checked while Exporting to file systems
        Dim cslKeyChars As String = "/\|<>*?:" & Chr(34)
        'Defines the characters to be checked while Exporting to MDB file
        Const mdbKeyChars As String = "/\|<>*?:;" & Chr(34)
        'Defines the characters to be checked in the table name specified to export
        Const DelKeyChars As String = "`![]'." & Chr(34)

        'Holds the table name specified in MDB Format (through Export option)
        Dim tableName As String = ""
#End Region

        Try

            fileName = Trim(txtFileName.Text)
            formatType = Me.cmbFileType.Text
            ' txtPath is read-only, so its value comes only from the default export folder or from
            ' the Browse dialog.
            exportPath = Trim(txtPath.Text)

            tableName = Trim(txtTableName.Text)

            ' Check and remove backslash.
            If exportPath.EndsWith("\") Then
                ' Only one trailing backslash is removed, so that the single "\" added when
                ' building paths below does not double up.
                exportPath = Mid(exportPath, 1, Len(exportPath) - 1)
            End If

            ' Error handling for invalid export path
            If exportPath = "" Then
                MessageBox.Show("Specify a valid export path.", m_ReportManager.InstRdlGenerator.ComponentName,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtPath.Focus()

                'Exit Export option
                Exit Sub

            ElseIf Not Directory.Exists(exportPath) Then

                MessageBox.Show("The given export path does not exist. " &
                                "Select or enter a valid export path.", exportPath, MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
                Me.txtPath.Focus()
                Exit Sub
            End If

            ' Error handling for invalid file name

            If fileName = "" Then
                MessageBox.Show("Specify a valid file name.", m_ReportManager.InstRdlGenerator.ComponentName,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.txtFileName.Focus()
                Exit Sub


            ElseIf Len(fileName) > 100 Then
                ' 100 matches the MaxLength of txtFileName.
                MessageBox.Show("The file name you specified is invalid or too long.",
                                m_ReportManager.InstRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.txtFileName.Focus()
                Exit Sub
            End If

            ' Check for invalid character in File name other than MDB export
            If formatType <> "MDB" Then
                ' A file name is rejected if it has any listed character or a tab.
                For i = 1 To Len(cslKeyChars)
                    If InStr(fileName, Mid(cslKeyChars, i, 1)) <> 0 OrElse InStr(fileName, vbTab) > 0 Then
                        MessageBox.Show("File Name cannot contain the following characters: " &
                                        vbCrLf & cslKeyChars, m_ReportManager.InstRdlGenerator.ComponentName,
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtFileName.Focus()
                        Exit Sub
                    End If
                Next
            Else
                ' Check for invalid character in File name for MDB exprot
                For i = 1 To Len(mdbKeyChars)
                    If InStr(fileName, Mid(mdbKeyChars, i, 1)) <> 0 OrElse InStr(fileName, vbTab) > 0 Then
                        MessageBox.Show("File Name cannot contain the following characters: " &
                                        vbCrLf & mdbKeyChars, m_ReportManager.InstRdlGenerator.ComponentName,
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtFileName.Focus()
                        Exit Sub
                    End If
                Next
            End If

            ' Handling for MDB export
            ' Error handling for invalid table name

            If formatType = "MDB" Then
                If tableName = "" Then
                    MessageBox.Show("Specify a valid table name.", m_ReportManager.InstRdlGenerator.ComponentName,
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    Me.txtTableName.Focus()
                    Exit Sub
                End If

                ' Check for invalid character in table name

                For i = 1 To Len(DelKeyChars)
                    ' The table name is later wrapped in [ ] in a DROP TABLE statement, so
                    ' brackets, quotes, dots and similar characters are refused here.
                    If InStr(tableName, Mid(DelKeyChars, i, 1)) <> 0 OrElse InStr(tableName, vbTab) > 0 Then
                        MessageBox.Show("Table Name cannot contain the following characters: " &
                                        vbCrLf & DelKeyChars, m_ReportManager.InstRdlGenerator.ComponentName,
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtTableName.Focus()
                        Exit Sub
                    End If
                Next

                ' 50 matches the MaxLength of txtTableName.
                If tableName.Length > 50 Then
                    MessageBox.Show("Table name cannot exceed 50 characters. Specify a different name.", m_ReportManager.InstRdlGenerator.ComponentName,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtTableName.Focus()
                    Exit Sub
                End If
            End If


            ' Handling for add a time stamped foldeer

            If Me.chkExporttoTimeStampFolder.Checked = True Then

                ' The subfolder name has the form year-month-day hour.minute.second, using dots
                ' because ":" is not allowed in folder names. This subfolder is not created here,
                ' and its name changes every second, so the existence check below normally finds
                ' nothing when this option is on.
                exportPath = exportPath & "\" & DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss", Globalization.CultureInfo.InvariantCulture)

            End If

            ' Handling for the already same file name
            exportFullName = ""
            ' The extension is the format text exactly as listed, for example "Sales" with PDF
            ' gives "Sales.PDF".
            exportFullName = exportPath & "\" & fileName & "." & formatType
            'Check whether the same file name alraedy exists in the specified path
            If File.Exists(exportFullName) Then
                ' For MDB, an existing database file is kept. The user is asked only when the
                ' chosen table is already in it, and if the table is absent the export goes ahead
                ' with no prompt.
                Select Case formatType
                    Case "MDB"
                        ' TableExistsInMdb also returns False after showing an error, so a failed
                        ' check lets the export continue without asking.
                        If TableExistsInMdb(exportFullName, tableName) Then
                            If MessageBox.Show("A table with the name " & Quotes(tableName) & " already exists. Do you want to replace it?",
                                               m_ReportManager.InstRdlGenerator.ComponentName, MessageBoxButtons.YesNo,
                                               MessageBoxIcon.Question) = DialogResult.No Then
                                Me.txtTableName.Focus()
                                Exit Sub
                            Else
                                ' If the table cannot be dropped, the dialog stays open and
                                ' nothing is exported.
                                If Not DeleteTableFromMdb(exportFullName, tableName) Then
                                    Me.txtTableName.Focus()
                                    Exit Sub
                                End If
                            End If
                        End If
                    ' For other formats the file is not deleted here. Yes only allows the export
                    ' to proceed to the same path.
                    Case Else
                        If MessageBox.Show("A file with the name " & Quotes((fileName & "." & formatType)) & " already exists in the given path. Would you like to replace it?",
                                           m_ReportManager.InstRdlGenerator.ComponentName, MessageBoxButtons.YesNo,
                                           MessageBoxIcon.Question) = DialogResult.No Then
                            Exit Sub
                        End If
                End Select
            End If

            ' The flag is set only for the duration of Export. Export catches its own errors and
            ' throws only when its error log cannot be written. The catch below then restores the
            ' flag and the cursor, shows the error before logging it and leaves the dialog open.
            m_ReportManager.InstRdlGenerator.IsExportViaExportDialog = True

            Me.Cursor = Cursors.WaitCursor

            ' tableName is empty for formats other than MDB, because changing the format clears
            ' txtTableName.
            m_ReportManager.Export(exportPath, fileName, formatType, False, tableName)

            Me.Cursor = Cursors.Default

            m_ReportManager.InstRdlGenerator.IsExportViaExportDialog = False

            ' The dialog closes only after an export that did not throw. Every validation failure
            ' above leaves it open.
            Me.Close()


        Catch ex As Exception
            Me.Cursor = Cursors.Default
            m_ReportManager.InstRdlGenerator.IsExportViaExportDialog = False
            MessageBox.Show(ex.Message, m_ReportManager.InstRdlGenerator.ComponentName,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            m_ReportManager.WriteToLog(ModuleName, MethodInfo.GetCurrentMethod.Name,
                                     Err.Number.ToString, ex.Message)
        End Try

    End Sub
#End Region

#Region "Export Browse Click Method"
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) _
         Handles cmdBrowse.Click


        FolderBrowserDialog1.Description = "Select the destination folder to export " &
                "the data."
        If (FolderBrowserDialog1.ShowDialog() = DialogResult.OK) Then
            txtPath.Text = FolderBrowserDialog1.SelectedPath
        End If

        ' Focus moves to OK so that pressing Enter accepts the chosen folder.
        cmdOk.Select()

    End Sub
#End Region

#Region "Cancel Click Method"

    ''' <summary>
    ''' To perform cancel button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdCancel.Click

        Try

            'close the form
            Me.Close()

        Catch ex As Exception
            m_ReportManager.WriteToLog(ModuleName, MethodInfo.GetCurrentMethod.Name,
                                     Err.Number.ToString, ex.Message)
        End Try
    End Sub
#End Region

#Region "Export Type Selected Index Change"
    Private Sub cmbFileType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFileType.SelectedIndexChanged
        If (cmbFileType.Text = "MDB") Then
            lblTableName.Visible = True
            Me.txtTableName.Visible = True
            ' Choosing MDB resets the table name to the default and discards any name typed
            ' before.
            txtTableName.Text = m_DefaultTableName
        Else
            lblTableName.Visible = False
            txtTableName.Visible = False
            txtTableName.Text = ""
        End If
    End Sub
#End Region

#Region "Check Existing Table in MDB type Method"
    Private Function TableExistsInMdb(fileName As String, _
     tableName As String) As Boolean

#Region "Variables Declaration"
        Dim isExists As Boolean
        Dim ado_cat As Object
        Dim ado_tbl As Object
        Dim ado_conn As Object
#End Region

        Try

            isExists = False
            ado_cat = Nothing
            ado_tbl = Nothing
            ado_conn = Nothing

            ' These are late-bound COM objects. ado_tbl is only tested for Nothing below, and the
            ' loop then reuses it as its loop variable.
            ado_cat = CreateObject("ADOX.Catalog")
            ado_tbl = CreateObject("ADOX.Table")
            ado_conn = CreateObject("ADODB.Connection")

            'Open MDB file
            If Len(fileName) Then
                ' The check runs only when the open connection reports state 1 (open); otherwise
                ' the result stays False.
                ado_conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                        & fileName)

                'Check ado connection
                If Not ado_conn Is Nothing Then
                    'Check connection state
                    If ado_conn.state = 1 Then

                        'Check catalog  is specifed
                        If Not ado_cat Is Nothing Then
                            'Assign ado connection to ado catalog
                            ado_cat.ActiveConnection = ado_conn
                        End If

                        'Check table fix
                        If Not ado_tbl Is Nothing Then
                            'Loop in the table
                            For Each ado_tbl In ado_cat.Tables
                                ' Only entries of type TABLE count, so views and system tables
                                ' with the same name are ignored.
                                If (ado_tbl.Type = "TABLE" AndAlso ado_tbl.Name = tableName) Then
                                    'If the table exist then return true
                                    isExists = True
                                End If
                            Next
                        End If
                        'Close connection
                        ado_conn.close()
                    End If
                End If
            Else
                ' If file Invalid
                isExists = False
            End If

            'Return result
            Return isExists

        Catch ex As Exception
            ' On any error the user sees a message and the caller gets False.
            isExists = False
            'Show exception message
            MessageBox.Show("The following error occurred while examining " &
                            Quotes(fileName) & ": " & vbNewLine & vbNewLine &
                            ex.Message, m_ReportManager.InstRdlGenerator.ComponentName,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            'Dispose the objects
            If Not ado_cat Is Nothing Then
                ado_cat = Nothing
            End If
            If Not ado_conn Is Nothing Then
                ado_conn = Nothing
            End If
            If Not ado_tbl Is Nothing Then
                ado_tbl = Nothing
            End If
        End Try

        Return isExists

    End Function
#End Region

#Region "Delete Existing Table in MDB Type Method- Declare the Function"
    Private Function DeleteTableFromMdb(fileName As String, _
       tableName As String) As Boolean

#Region "Variables Declaration"
        Dim isDeleted As Boolean
        Dim ado_tbl As Object
        Dim ado_conn As Object
#End Region

        Try

            isDeleted = False
            ado_tbl = Nothing
            ado_conn = Nothing

            'Create object for ADO
            ado_tbl = CreateObject("ADOX.Table")
            ado_conn = CreateObject("ADODB.Connection")

            'Open the file
            If Len(fileName) Then
                'check the file Invalid
                ado_conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                                        & fileName)
                If Not ado_conn Is Nothing Then
                    'Check connection state

                    If ado_conn.state = 1 Then
                        ' The name is bracketed so that spaces are allowed. This relies on the
                        ' character check in cmdOk_Click.
                        ado_conn.execute("Drop table [" & tableName & "]")
                        ado_conn.close()
                        ' True only when the connection opened and the DROP statement did not
                        ' throw.
                        isDeleted = True
                    End If
                Else
                    MessageBox.Show("Unable to open " & Quotes(fileName),
                                    m_ReportManager.InstRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    isDeleted = False
                End If
            Else
                ' If file Invalid
                isDeleted = False
            End If

            'Return the result
            Return isDeleted
        Catch ex As Exception
            'Show exception message
            MessageBox.Show("The following error occurred while overwriting " &
                            Quotes(tableName) & ": " & vbNewLine & vbNewLine &
                            ex.Message, m_ReportManager.InstRdlGenerator.ComponentName,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            isDeleted = False
        Finally
            'Dispose the objects
            If Not ado_conn Is Nothing Then
                If ado_conn.state = 1 Then ado_conn.close()
                ado_conn = Nothing
            End If
            If Not ado_tbl Is Nothing Then
                ado_tbl = Nothing
            End If
        End Try

        Return isDeleted

    End Function
#End Region

#Region "Quotes Function"
    Public Function Quotes(ByVal data As Object) As String

        ' Used only for messages; embedded single quotes are doubled, for example it's becomes
        ' 'it''s'.
        Quotes = "'" & data.ToString.Replace("'", "''") & "'"

    End Function
#End Region

#Region "Store Header Values to Variable Method"
    ''' <summary>
    ''' To store the header values as variable
    ''' </summary>
    ''' <param name="reportName1"></param>
    ''' <param name="sHeaderTable"></param>
    ''' <param name="sPropTable"></param>
    ''' <remarks></remarks>
    Private Sub GetReportTableNames(ByVal reportName1 As String, _
       ByRef sHeaderTable As String, _
        ByRef sPropTable As String)

#Region "Variables Declaration"
        Dim i As Integer
#End Region

        Try

            'Check the report name is null
            If (reportName1 = "") Then

                ' These defaults apply when no "Report Name" header is found.
                sHeaderTable = "tblHeader"
                sPropTable = "tblProperties"

                'Check the report properties have ‘Report Name’
                If m_ReportManager.InstRdlGenerator.lstReportHeaders.Count _
                          <> 0 Then
                    'Store the header values as variable
                    For i = 0 To _
                              m_ReportManager.InstRdlGenerator.lstReportHeaders.Count - 1
                        ' The header name match ignores case. If several headers match, the last
                        ' one wins.
                        If (StrComp(
                                m_ReportManager.InstRdlGenerator.lstReportHeaders(i).HeaderName,
                            "Report Name", CompareMethod.Text) = 0) Then
                            reportName1 =
                                m_ReportManager.InstRdlGenerator.lstReportHeaders(i).HeaderValue.
                                        ToString
                            ' Only spaces and hyphens are replaced, for example "Sales Q-1" gives
                            ' "tblSales_Q_1Header" and "tblSales_Q_1". Other characters stay, so
                            ' the default can still fail the table name check.
                            reportName1 = reportName1.Replace(" ", "_")
                            reportName1 = reportName1.Replace("-", "_")
                            sHeaderTable = "tbl" & reportName1 & "Header"
                            sPropTable = "tbl" & reportName1
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            m_ReportManager.WriteToLog(ModuleName, MethodInfo.GetCurrentMethod.Name,
               Err.Number.ToString, ex.Message)
        End Try

    End Sub
#End Region

#Region "Export Dialog Shown"
    ''' <summary>
    ''' To load the export details 
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <param name="ReportName"></param>
    ''' <remarks></remarks>
    Public Sub LoadExportDetails(ByVal FileName As String, ByVal ReportName As String)

        Try

            'Retrieves the export properties
            m_ReportManager.GetReportName()

            'Check the report name is null
            If m_ReportManager.InstRdlGenerator.ReportName.ToString() <> "" Then
                m_InitReportName = m_ReportManager.InstRdlGenerator.ReportName.ToString()
            Else
                m_InitReportName = ""
            End If

            'Get the default path of the generated reports
            m_ExportPath = System.IO.Path.Combine(m_ReportManager.InstRdlGenerator.ApplicationDirectoryPath, "Export")
            txtPath.Text = m_ExportPath

            ' OpenFileName is always empty here, so the names come from the report headers. The
            ' table box filled next is cleared again when the format is set to the first entry,
            ' and it is refilled when MDB is chosen.
            GetReportTableNames(OpenFileName, m_MacroFileName, m_DefaultTableName)

            'Get the default table name 
            txtTableName.Text = m_DefaultTableName

            'Check the report name is null
            If m_InitReportName <> "" Then
                txtFileName.Text = m_InitReportName
            End If

            'Set the From type to 'html' as default
            cmbFileType.Text = cmbFileType.Items(0).ToString

            'Create the export folder if it does not exist
            If Not Directory.Exists(txtPath.Text) Then

                ' If creating the folder fails, the rest of this method is skipped and the error
                ' is only logged.
                Directory.CreateDirectory(txtPath.Text)

            End If

            'Change the label text format for evaluation. For Evaluation: "This evaluation version exports only x records" 
            If m_ReportManager.InstRdlGenerator.IsEval = True Then

                lblEvalInfo.Text = "Note: This evaluation version exports only " & CType(m_ReportManager.InstRdlGenerator.MaxEvalRecordCounts, String) & " records."
            Else
                lblEvalInfo.Visible = False
                ' Shrinks the form by the hidden label's height plus a 5 pixel gap, 14 + 5 = 19
                ' pixels.
                Height = Height - lblEvalInfo.Height - 5
            End If

        Catch ex As Exception
            m_ReportManager.WriteToLog(ModuleName, MethodInfo.GetCurrentMethod.Name,
               Err.Number.ToString, ex.Message)
        End Try


    End Sub

#End Region
End Class
End Namespace
