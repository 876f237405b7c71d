' Appends plain-text audit records to an activity log for permission grants, permission
' revocations and inheritance changes, and appends error lines to a separate error log. Each
' writer calls an init routine first, takes a free file number, opens the log in append mode,
' prints a fixed sequence of header and indented list lines, and closes the file number on the way
' out. Errors in the activity writers are handled in one of two ways: they are swallowed through
' On Error labels, or they are caught by Try/Catch and passed to WriteToLog. WriteToLog reports
' its own failures to no other log.
Imports Pelvera.Windows.Management
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters
Imports Microsoft.VisualBasic

Partial Public Module mGlob

#Region "Grant Permission Logs"

    ''' <summary>
    ''' Writes one grant record. The order is a blank separator line, the task line, the template
    ''' name, a timestamp, then indented lists of options, paths, accounts and permissions, and
    ''' finally the ACE type and apply-to target.
    ''' </summary>
    Public Sub Grantpermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        ' A runtime error at any point, including a Nothing list reaching a For Each, jumps to
        ' errhand and ends the sub without raising an error. Whatever lines were already printed
        ' stay in the log as a partial record.
        On Error GoTo errhand
        Call InitModifierLog()
        Dim intFileNo As Short
        'Get a free file number
        intFileNo = FreeFile()
        'Open the file in append mode
        FileOpen(intFileNo, CurrentPath("Activitylog.log", True), OpenMode.Append)
        ' The empty line separates this record from the previous entry in the shared log.
        PrintLine(intFileNo, "")
        PrintLine(intFileNo, Managertask)
        PrintLine(intFileNo, "Template Name:" & Space(1) & Reportname)
        Print(intFileNo, "Date and Time:")
        ' Print does not add a line break, so the date stays on the same line as its label and the
        ' time follows it. The "0#" format pads to two digits, for example month 3 becomes "03".
        Print(intFileNo, (Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####")))
        PrintLine(intFileNo, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(intFileNo, "Selected options:")
        For Each selectedoption As String In selectedoptions
            PrintLine(intFileNo, Space(3) & selectedoption)
        Next
        PrintLine(intFileNo, "Folder\File path:")
        For Each path As String In pathlst
            PrintLine(intFileNo, Space(3) & path)
        Next
        PrintLine(intFileNo, "Accounts:")
        For Each Account As String In selectedAccountlist
            PrintLine(intFileNo, Space(3) & Account)
        Next
        ' The comparison ignores case. Any value other than "Allow", including "Both" or an empty
        ' string, goes to the Deny heading below.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(intFileNo, "Allow permission:")
            For Each permission As String In permissions
                PrintLine(intFileNo, Space(3) & permission)
            Next
        Else
            PrintLine(intFileNo, "Deny permission:")
            For Each permission As String In permissions
                PrintLine(intFileNo, Space(3) & permission)
            Next
        End If
        PrintLine(intFileNo, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(intFileNo, "Apply to:" & Space(1) & Applyontotype)
' FreeFile returns numbers starting at 1. If the error happened before a number was assigned,
' intFileNo is still 0 and nothing is closed.
exithand:
        If intFileNo <> 0 Then FileClose(intFileNo)
        Exit Sub
' Resume clears the pending error and continues at exithand, so the file number is still released
' after a failure.
errhand:
        Resume exithand
    End Sub
#End Region

#Region "Revoke Permission Logs"
    ''' <summary>
    ''' Writes a revoke record. Unlike the grant log, its name line reads "Report Name:" and appears
    ''' only for non-empty text, and its date label reads "Date Time:". String.Equals treats Nothing
    ''' as different from String.Empty, so a Nothing name still prints an empty "Report Name:" line.
    ''' </summary>
    Public Sub Revokepermissionlog(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtypelst As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String)
        On Error GoTo errhand
        Dim ACEtype As String = String.Empty
        Call InitModifierLog()
        Dim intFileNo As Short
        'Get a free file number
        intFileNo = FreeFile()
        'Open the file in append mode
        FileOpen(intFileNo, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(intFileNo, "")
        PrintLine(intFileNo, Managertask)
        If Not String.Equals(Reportname, String.Empty) Then
            PrintLine(intFileNo, "Report Name:" & Space(1) & Reportname)
        End If
        Print(intFileNo, "Date Time:")
        Print(intFileNo, (Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####")))
        PrintLine(intFileNo, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(intFileNo, "Folder\File path:")
        For Each path As String In pathlst
            PrintLine(intFileNo, Space(3) & path)
        Next
        ' The heading is skipped for an empty list. The loop that follows then prints nothing, so
        ' the record has no stray "Accounts:" line.
        If selectedAccountlist.Count <> 0 Then
            PrintLine(intFileNo, "Accounts:")
        End If
        For Each Account As String In selectedAccountlist
            PrintLine(intFileNo, Space(3) & Account)
        Next
        If permissions.Count <> 0 Then
            ' Only the first entry of ACEtypelst is read. Permissions are printed only when both
            ' lists are non-empty. If that entry is not Allow, Deny or Both (ignoring case),
            ' neither a heading nor the permission list is written.
            If ACEtypelst.Count <> 0 Then
                ACEtype = ACEtypelst(0).ToString()
                If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    PrintLine(intFileNo, "Allow permission:")
                    For Each permission As String In permissions
                        PrintLine(intFileNo, Space(3) & permission)
                    Next
                ElseIf String.Equals(ACEtype, "Deny", StringComparison.InvariantCultureIgnoreCase) Then
                    PrintLine(intFileNo, "Deny permission:")
                    For Each permission As String In permissions
                        PrintLine(intFileNo, Space(3) & permission)
                    Next
                ElseIf String.Equals(ACEtype, "Both", StringComparison.InvariantCultureIgnoreCase) Then
                    ' "Both" puts the whole permission list under one combined heading instead of
                    ' splitting it by type.
                    PrintLine(intFileNo, "Both Allow and Deny permissions:")
                    For Each permission As String In permissions
                        PrintLine(intFileNo, Space(3) & permission)
                    Next
                End If
            End If
        End If
exithand:
        If intFileNo <> 0 Then FileClose(intFileNo)
        Exit Sub
errhand:
        Resume exithand
    End Sub

    ''' <summary>
    ''' Produces the same layout as Revokepermissionlog, but also prints a "Selected options:" list,
    ''' labels the name "Template Name:", and uses Try/Catch in place of On Error labels.
    ''' </summary>
    Public Sub Revokepermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtypelst As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoption As List(Of String))
        Dim intFileNo As Short
        ' intFileNo is declared outside the Try so that the Catch block can still close the file
        ' number.
        Try

            Dim ACEtype As String = String.Empty
            Call InitModifierLog()
            'Get a free file number
            intFileNo = FreeFile()
            'Open the file in append mode
            FileOpen(intFileNo, CurrentPath("Activitylog.log", True), OpenMode.Append)
            PrintLine(intFileNo, "")
            PrintLine(intFileNo, Managertask)
            If Not String.Equals(Reportname, String.Empty) Then
                PrintLine(intFileNo, "Template Name:" + Space(1) + Reportname)
            End If
            Print(intFileNo, "Date Time:")
            Print(intFileNo, (Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####")))
            PrintLine(intFileNo, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
            PrintLine(intFileNo, "Selected options:")
            For Each selectedoptions As String In selectedoption
                PrintLine(intFileNo, Space(3) + selectedoptions)
            Next

            PrintLine(intFileNo, "Folder\File path:")
            For Each path As String In pathlst
                PrintLine(intFileNo, Space(3) + path)
            Next
            If selectedAccountlist.Count <> 0 Then
                PrintLine(intFileNo, "Accounts:")
            End If
            For Each Account As String In selectedAccountlist
                PrintLine(intFileNo, Space(3) + Account)
            Next
            If permissions.Count <> 0 Then
                If ACEtypelst.Count <> 0 Then
                    ACEtype = ACEtypelst(0).ToString()
                    If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        PrintLine(intFileNo, "Allow permission:")
                        For Each permission As String In permissions
                            PrintLine(intFileNo, Space(3) + permission)
                        Next
                    ElseIf String.Equals(ACEtype, "Deny", StringComparison.InvariantCultureIgnoreCase) Then
                        PrintLine(intFileNo, "Deny permission:")
                        For Each permission As String In permissions
                            PrintLine(intFileNo, Space(3) + permission)
                        Next
                    ElseIf String.Equals(ACEtype, "Both", StringComparison.InvariantCultureIgnoreCase) Then
                        PrintLine(intFileNo, "Both Allow and Deny permissions:")
                        For Each permission As String In permissions
                            PrintLine(intFileNo, Space(3) + permission)
                        Next
                    End If
                End If
            End If
exithand:
            If intFileNo <> 0 Then FileClose(intFileNo)

        Catch ex As Exception
            ' The file is closed before WriteToLog runs. WriteToLog then opens its own file number
            ' for the error log.
            If intFileNo <> 0 Then FileClose(intFileNo)
            ' Inside a Catch block, Visual Basic fills the Err object from the caught exception,
            ' so Err.Number and Err.Description describe that exception.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "Revokepermissionlognew")
        End Try
    End Sub

#End Region

#Region "Inheritance Logs"
    ''' <summary>
    ''' Writes a short record with a fixed "&lt;Inheritance Change&gt;" heading, a timestamp and one
    ''' path. The caller's task text is followed by " Was Applied".
    ''' </summary>
    Public Sub InheritanceLog(ByVal inheritancetask As String, ByVal path As String)
        On Error GoTo errhand
        Call InitModifierLog()
        Dim intFileNo As Short
        'Get a free file number
        intFileNo = FreeFile()
        'Open the file in append mode
        FileOpen(intFileNo, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(intFileNo, "")
        PrintLine(intFileNo, "<Inheritance Change>")
        Print(intFileNo, "Date Time:")
        Print(intFileNo, (Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####")))
        PrintLine(intFileNo, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(intFileNo, "Folder\File path:" & Space(1) & path)
        ' This line is indented by one space, while the list items in the other records are
        ' indented by three.
        PrintLine(intFileNo, Space(1) & inheritancetask & " Was Applied")
exithand:
        If intFileNo <> 0 Then FileClose(intFileNo)
        Exit Sub
errhand:
        Resume exithand
    End Sub
#End Region
#Region "Error Log"
    ''' <summary>
    ''' Appends one line per error to a separate error log. The line holds the date, time,
    ''' object-function name, error number and message. It calls InitLog rather than
    ''' InitModifierLog, and any failure while writing is swallowed.
    ''' </summary>
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)
        On Error GoTo ErrHandler
        Call InitLog()
        Dim intFileNo As Short
        Dim lngTotNoOfChars As Short

        'Get a free file number
        intFileNo = FreeFile()
        'Open the file in append mode
        FileOpen(intFileNo, CurrentPath("NTFSSecurityManagerErrorLog.Log", True), OpenMode.Append)
        lngTotNoOfChars = 90 - Len(aObjectName & "-" & aFunctionName)
        ' This date line has no label. It is printed straight away so that each error entry starts
        ' with its timestamp.
        Print(intFileNo, (Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####")))
        Print(intFileNo, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        ' Three spaces separate the time from the source name. Tabs separate the number and the
        ' message, so each field can be found by splitting on tabs after the leading timestamp.
        PrintLine(intFileNo, Space(3) & aObjectName & "-" & aFunctionName & vbTab & aErrorNumber & vbTab & aErrorMessage)

ExitHandler:
        If intFileNo <> 0 Then FileClose(intFileNo)
        Exit Sub
ErrHandler:
        Resume ExitHandler
    End Sub
#End Region
End Module
