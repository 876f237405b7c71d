' Provides helpers for report and scheduling forms: they enable toolbar buttons based on the
' report grid's contents, convert tab names between internal and display forms, supply fixed month
' and weekday name arrays, prompt for a UNC path list file, and wrap the ScanProfile object from
' the domain scanner library. The toolbar methods reach buttons late-bound through the form
' returned by FindForm, so that form must expose members with exactly those names. Each profile
' wrapper creates its own ScanProfile, calls Initialize with the application path, the error log
' path and a version string, and only uses the object if that succeeds. Methods with On Error
' handlers log through WriteToLog and do not re-raise, so callers see only the default return
' value.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerDomainScanner

Namespace ReportScheduling
Partial Module DomainTreeHelpers
#Region "  Public Methods - Display and Invalidate Toolbar Icons "
    ''' <summary>
    ''' With blnDisableButtons set, every listed control is disabled. Otherwise refresh, customize
    ''' and filter need at least one column, while export, preview, print, email and the find
    ''' controls need at least one row. For example, a grid with 3 columns and 0 rows enables only
    ''' refresh, customize and filter. The grid is late-bound, so it must expose RowCount and
    ''' ColumnCount.
    ''' </summary>
    Public Sub InvalidateReportToolBar(ByVal strResourceName As String, ByRef objToolBar As ToolStrip, ByRef blnDisableButtons As Boolean, ByRef objReportGrid As Object)
        On Error GoTo Err_Handler
        Dim blnEnabled As Boolean
        If objReportGrid.RowCount >= 1 Then
            blnEnabled = True
        Else
            blnEnabled = False
        End If

        If blnDisableButtons Then
            ' Casting the form to Object forces late binding. A form lacking one of these members
            ' raises an error that jumps to the handler, and any controls already changed keep
            ' their new state.
            CObj(objToolBar.FindForm).RefreshEx.Enabled = False
            CObj(objToolBar.FindForm).export.Enabled = False
            CObj(objToolBar.FindForm).preview.Enabled = False
            CObj(objToolBar.FindForm).print.Enabled = False
            CObj(objToolBar.FindForm).customize.Enabled = False
            CObj(objToolBar.FindForm).filter.Enabled = False
            CObj(objToolBar.FindForm).email.Enabled = False

            CObj(objToolBar.FindForm).lblfind.Enabled = False
            CObj(objToolBar.FindForm).txtfind.Enabled = False
            CObj(objToolBar.FindForm).find.Enabled = False
        Else
            CObj(objToolBar.FindForm).RefreshEx.Enabled = (objReportGrid.ColumnCount > 0)
            CObj(objToolBar.FindForm).export.Enabled = blnEnabled
            CObj(objToolBar.FindForm).preview.Enabled = blnEnabled
            CObj(objToolBar.FindForm).print.Enabled = blnEnabled
            CObj(objToolBar.FindForm).customize.Enabled = (objReportGrid.ColumnCount > 0)
            CObj(objToolBar.FindForm).filter.Enabled = (objReportGrid.ColumnCount > 0)
            CObj(objToolBar.FindForm).email.Enabled = blnEnabled

            CObj(objToolBar.FindForm).lblfind.Enabled = blnEnabled
            CObj(objToolBar.FindForm).txtfind.Enabled = blnEnabled
            CObj(objToolBar.FindForm).find.Enabled = blnEnabled
        End If

        Exit Sub
Err_Handler:
        ' The error is only logged, so the caller cannot tell that the toolbar was left partly
        ' updated.
        WriteToLog(VB.Err.Number, VB.Err.Description, "mGlob", "InvalidateReportToolBar")
    End Sub

    ''' <summary>
    ''' Despite the name, this sets the seven report buttons to blnDataAvailable, so passing True
    ''' enables them. The find label, text box and button are left unchanged.
    ''' </summary>
    Public Sub DisableToolBarIcons(ByVal strResourceName As String, ByRef objToolBar As ToolStrip, ByVal blnDataAvailable As Boolean)
        On Error GoTo Err_Handler

        CObj(objToolBar.FindForm).RefreshEx.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).export.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).preview.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).print.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).customize.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).filter.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).email.Enabled = blnDataAvailable

        ' ContainsKey matches the item's Name. The favorites button is enabled whatever
        ' blnDataAvailable is, and forms without it skip this step instead of raising a
        ' late-binding error.
        If objToolBar.Items.ContainsKey("favorites") Then
            CObj(objToolBar.FindForm).favorites.Enabled = True
        End If
        Exit Sub
Err_Handler:
        WriteToLog(VB.Err.Number, VB.Err.Description, "mGlob", "DisableToolBarIcons")
    End Sub
#End Region
    ''' <summary>
    ''' Splits at the first hyphen, maps the known prefix to its display form and keeps the rest.
    ''' For example, "Users-Local" becomes "Users and Groups-Local". Names with no hyphen or an
    ''' unlisted prefix come back unchanged.
    ''' </summary>
    Public Function GetDisplayTabNameFromInternalTabName(ByVal strTabName As String) As String
        On Error GoTo Err_Handler
        Dim strName As String
        Dim intPos As Short
        strName = strTabName
        If Not ISEmpty(Trim(strTabName)) Then
            ' InStr is 1-based and returns 0 when there is no hyphen, which If treats as False.
            ' For "Registrys-HKLM" it returns 10, giving prefix Mid(1, 9) = "Registrys" and rest
            ' Mid(11) = "HKLM". A position above 32767 overflows the Short, and the handler then
            ' returns the input.
            intPos = InStr(strTabName, "-")
            If intPos Then
                Dim strSubName As String
                Dim strSubTabName As String
                strSubName = Mid(strTabName, 1, intPos - 1)
                strSubTabName = Mid(strTabName, intPos + 1)
                Select Case strSubName
                    Case "SystemInfos"
                        strName = "System Info-" & strSubTabName
                    Case "Registrys"
                        strName = "Registry-" & strSubTabName
                    Case "Users"
                        strName = "Users and Groups-" & strSubTabName
                    Case "Resources"
                        strName = "Shares and Resources-" & strSubTabName
                    Case Else
                        strName = strTabName
                End Select
            End If
        End If
Exit_Path:
        GetDisplayTabNameFromInternalTabName = strName
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDisplayTabNameFromInternalTabName")
        strName = strTabName
        Resume Exit_Path
    End Function

    ''' <summary>
    ''' Only the System Info and Registry prefixes are mapped back. "Users and Groups-X" and "Shares
    ''' and Resources-X" are returned as given rather than as "Users-X" or "Resources-X". Only the
    ''' first hyphen splits, so "System Info-A-B" keeps "A-B" intact.
    ''' </summary>
    Public Function GetInternalTabNameFromDisplayTabName(ByVal strTabName As String) As String
        On Error GoTo Err_Handler
        Dim strName As String
        Dim intPos As Short
        strName = strTabName
        If Not ISEmpty(Trim(strTabName)) Then
            intPos = InStr(strTabName, "-")
            If intPos Then
                Dim strSubName As String
                Dim strSubTabName As String
                strSubName = Mid(strTabName, 1, intPos - 1)
                strSubTabName = Mid(strTabName, intPos + 1)
                Select Case strSubName
                    Case "System Info"
                        strName = "SystemInfos-" & strSubTabName
                    Case "Registry"
                        strName = "Registrys-" & strSubTabName
                    Case Else
                        strName = strTabName
                End Select
            End If
        End If
Exit_Path:
        GetInternalTabNameFromDisplayTabName = strName
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetInternalTabNameFromDisplayTabName")
        strName = strTabName
        Resume Exit_Path
    End Function
    ''' <summary>
    ''' Returns an empty string when no dialog object is passed, and otherwise the trimmed FileName
    ''' after ShowOpen. There is no error handler here, so failures from the late-bound dialog reach
    ''' the caller.
    ''' </summary>
    Public Function GetFolderUNCPathListFileName(ByRef dlgCommon As Object) As String
        Dim strName As String
        strName = ""
        If Not dlgCommon Is Nothing Then
            dlgCommon.FileName = Nothing
            dlgCommon.DialogTitle = "Select text file to import UNC paths to Folders"
            dlgCommon.Filter = "Text Documents (*.txt)|*.txt"
            dlgCommon.ShowOpen()
            strName = Trim(dlgCommon.FileName)
        End If
        GetFolderUNCPathListFileName = strName
    End Function
    ''' <summary>
    ''' The return type is undeclared, so an Object holding a copy of a zero-based array is
    ''' returned, with January at index 0.
    ''' </summary>
    Public Function GetMonthNames()
        Dim Months(11) As String
        Months(0) = "January"
        Months(1) = "February"
        Months(2) = "March"
        Months(3) = "April"
        Months(4) = "May"
        Months(5) = "June"
        Months(6) = "July"
        Months(7) = "August"
        Months(8) = "September"
        Months(9) = "October"
        Months(10) = "November"
        Months(11) = "December"
        GetMonthNames = VB6.CopyArray(Months)
    End Function

    ''' <summary>
    ''' Monday is at index 0 and Sunday at 6, unlike the VB Weekday numbering where Sunday is 1, so
    ''' callers must not index this array with Weekday values directly.
    ''' </summary>
    Public Function GetWeekDayNames()
        Dim WeekDays(6) As String
        WeekDays(0) = "Monday"
        WeekDays(1) = "Tuesday"
        WeekDays(2) = "Wednesday"
        WeekDays(3) = "Thursday"
        WeekDays(4) = "Friday"
        WeekDays(5) = "Saturday"
        WeekDays(6) = "Sunday"
        GetWeekDayNames = VB6.CopyArray(WeekDays)
    End Function
#Region "NTFSManager API (Version 2.0)"
    ''' <summary>
    ''' Returns True only when Initialize succeeds and the library's GetSavedProfiles reports
    ''' success. If Initialize fails, varProfiles is left as the caller passed it.
    ''' </summary>
    Public Function GetSavedProfiles(ByRef varProfiles As Object) As Boolean
        On Error GoTo Err_Handler
        Dim S As New ScanProfile
        Dim blnDone As Boolean
        ' The same three Initialize arguments are used in every wrapper below, so a change to the
        ' path, log name or version string must be repeated in each one.
        If S.Initialize(CurrentPath(Nothing, True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.2.00") Then
            blnDone = S.GetSavedProfiles(varProfiles)
        End If
Exit_Path:
        GetSavedProfiles = blnDone
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedProfiles")
        blnDone = False
        Resume Exit_Path
    End Function
    ''' <summary>
    ''' Index 0 always holds a placeholder with ItemData -1, while every profile name gets ItemData
    ''' 0, so callers can tell the placeholder apart by that value.
    ''' </summary>
    Public Sub LoadSavedProfiles(ByRef objComboBox As ComboBox)
        'Loads the saved scan profile names in the Combobox 'objComboBox'.
        On Error GoTo Err_Handler
        Dim nIndex As Integer
        Dim i As Short
        Dim varProfiles As Object
        ' Exit_Path restores the cursor, and because the handler resumes there, the cursor is also
        ' reset after an error.
        Cursor.Current = Cursors.WaitCursor
        objComboBox.Items.Clear()
        objComboBox.Items.Add(New VB6.ListBoxItem("--Select a Profile--", -1))
        If GetSavedProfiles(varProfiles) Then
            ' Assumes a zero-based array. A non-array result raises an error, and the items added
            ' so far stay in the list.
            For i = 0 To UBound(varProfiles)
                nIndex = objComboBox.Items.Add(varProfiles(i))
                VB6.SetItemData(objComboBox, nIndex, 0)
            Next
        End If
Exit_Path:
        ' The placeholder is selected even when loading failed part way.
        If objComboBox.Items.Count > 0 Then
            objComboBox.SelectedIndex = 0
        End If
        If Not IsNothing(varProfiles) Then
            varProfiles = Nothing
        End If
        Cursor.Current = Cursors.Default
        Exit Sub

Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedProfiles")
        Resume Exit_Path
    End Sub
    ''' <summary>
    ''' Returns cancel when Initialize fails or an error occurs. Buttons and flags must be set
    ''' before ShowProfileMgrDialog, since the dialog is shown inside that call.
    ''' </summary>
    Public Function ShowProfileManagerDialog(ByVal dialogButtons As NTFSManagerCommon.ScanProfileDialogStyleEnum, ByRef varProfileInfo As Object, Optional ByVal spFlags As Integer = 1) As NTFSManagerCommon.ScanProfileDialogResultEnum
        On Error GoTo Err_Handler
        Dim varResult As NTFSManagerCommon.ScanProfileDialogResultEnum = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultCancel
        Dim S As New ScanProfile
        If S.Initialize(CurrentPath(Nothing, True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.2.00") Then
            S.ProfileDialogButtons = dialogButtons
            S.Flags = spFlags
            varResult = S.ShowProfileMgrDialog(varProfileInfo)
        End If
Exit_Path:
        ShowProfileManagerDialog = varResult
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowProfileManagerDialog")
        Resume Exit_Path
    End Function
    ''' <summary>
    ''' Returns cancel by default, as above. Here spFlags is typed Object, so its assignment to
    ''' Flags is converted at run time, and a value that cannot convert goes to the handler and
    ''' yields cancel.
    ''' </summary>
    Public Function ShowScanProfileDialog(ByVal creationDisposition As NTFSManagerCommon.ScanProfileCreationDispositionEnum, ByVal strProfileName As String, ByRef varProfileInfo As Object, Optional ByVal spFlags As Object = 1) As NTFSManagerCommon.ScanProfileDialogResultEnum
        On Error GoTo Err_Handler
        Dim varResult As NTFSManagerCommon.ScanProfileDialogResultEnum = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultCancel
        Dim S As New ScanProfile
        If S.Initialize(CurrentPath(Nothing, True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.2.00") Then
            S.Flags = spFlags
            varResult = S.InvokeDialog(creationDisposition, strProfileName, varProfileInfo)
        End If
Exit_Path:
        ShowScanProfileDialog = varResult
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowScanProfileDialog")
        Resume Exit_Path
    End Function
#End Region
End Module
End Namespace
