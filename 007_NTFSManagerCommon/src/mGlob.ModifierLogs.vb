' Appends readable permission-change entries to a shared log file, Activitylog.log, with one
' public routine per kind of task: a single modify, an account replace, a grant, a CAP revoke and
' a CAP apply. Each routine first calls InitModifierLog. It then takes a free VB file number,
' opens the log in append mode, writes a block of labelled lines and closes the file. Any runtime
' error is routed to a label that resumes at the close step, so a failed write never reaches the
' caller and can leave a partly written entry. List items are indented by three spaces and single
' values by one.
Imports System.IO
Imports Pelvera.Win.Management
Imports System.DirectoryServices
Imports System.Security.Principal
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.OleDb

Partial Public Module mGlob

#Region "LogFiles"

    ''' <summary>
    ''' Modifier Task
    ''' </summary>
    Public Sub ModifierLog(ByVal permissionsession As String, ByVal typeofval As String, ByVal path As String, ByVal Accountname As String, ByVal Permissions As String, ByVal IsBasicpermission As Boolean, Optional ByVal Applyonto As String = "This folder, Subfolders and files")
        ' Writes one modify entry. The timestamp is written only when typeofval equals "Old
        ' Values:" in any letter case; any other typeofval is written as a bare heading with no
        ' date and time.
        On Error GoTo L1
        InitModifierLog()


        ' fileno stays 0 until FreeFile returns. If InitModifierLog raises an error, the handler
        ' reaches L0 with fileno still 0 and skips FileClose.
        Dim fileno As Short
        fileno = FreeFile()
        FileOpen(fileno, CurrentPath("Activitylog.log", True), OpenMode.Append)
        ' A null or empty session text writes one blank line in place of the separator, the
        ' "<Modify Permissions>" header and the action text.
        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(fileno, permissionsession)
        Else
            PrintLine(fileno, " ")
            PrintLine(fileno, "<Modify Permissions>")
            PrintLine(fileno, "Action performed:" & Space(1) & permissionsession)
        End If
        If String.Equals(typeofval, "Old Values:", StringComparison.InvariantCultureIgnoreCase) Then
            ' Print leaves the output on the same line, so date and time join as MM-DD-YYYY
            ' HH:MM:SS. The "0#" format pads to two digits, so month 3 prints as "03" and minute 7
            ' as "07".
            Print(fileno, "Date and Time:")
            Print(fileno, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
            PrintLine(fileno, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
            PrintLine(fileno, typeofval)
        Else
            PrintLine(fileno, typeofval)
        End If
        PrintLine(fileno, "Folder\File path:" & Space(1) & path)
        PrintLine(fileno, "Account Name:" & Space(1) & Accountname)
        PrintLine(fileno, "Permissions:" & Space(1) & Permissions)
        PrintLine(fileno, "Applyontotype:" & Space(1) & Applyonto)

' Every path, normal or error, ends here, so the file is closed before the routine returns.
L0:
        If fileno Then FileClose(fileno)
        Exit Sub
' Resume L0 clears the pending error and continues at the close step; the error is not passed on
' to the caller.
L1:
        Resume L0
    End Sub
    ''' <summary>
    ''' Writes an account-replace entry. Unlike ModifierLog, it always writes the timestamp, then
    ''' the old account and each new account on its own line.
    ''' </summary>
    Public Sub ModifierLogforReplace(ByVal permissionsession As String, ByVal path As String, ByVal OldAccountname As String, ByVal NewAccountName As List(Of String), ByVal rights As String, ByVal AccessType As String, ByVal ApplyTo As String, ByVal status As String)
        On Error GoTo L1
        InitModifierLog()


        Dim fileno As Short
        fileno = FreeFile()
        FileOpen(fileno, CurrentPath("Activitylog.log", True), OpenMode.Append)
        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(fileno, permissionsession)
        Else
            PrintLine(fileno, " ")
            PrintLine(fileno, "<Modify Permissions>")
            PrintLine(fileno, "Action performed:" & Space(1) & permissionsession)
        End If
        Print(fileno, "Date and Time:")
        Print(fileno, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(fileno, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(fileno, "Folder\File path:" & Space(1) & path)
        PrintLine(fileno, "Accounts:")

        PrintLine(fileno, "Old Account:")
        PrintLine(fileno, Space(1) & OldAccountname)

        PrintLine(fileno, "New Account:")
        For Each item As String In NewAccountName
            PrintLine(fileno, Space(1) & item)
        Next
        ' A single space in rights, AccessType or ApplyTo suppresses that line. An empty string
        ' does not, so it still prints the label with nothing after it.
        If rights <> " " Then
            PrintLine(fileno, "Permissions:" & Space(1) & rights)
        End If
        If AccessType <> " " Then
            PrintLine(fileno, "Access Type:" & Space(1) & AccessType)
        End If
        If ApplyTo <> " " Then
            PrintLine(fileno, "ApplyTo:" & Space(1) & ApplyTo)
        End If
        ' Status is written unconditionally and always ends the entry.
        PrintLine(fileno, "Status:" & Space(1) & status)

L0:
        If fileno Then FileClose(fileno)
        Exit Sub
L1:
        Resume L0
    End Sub

    ''' <summary>
    ''' Writes a grant entry. Each path, account and permission goes on its own line, indented by
    ''' three spaces under its heading.
    ''' </summary>
    Public Sub Grantpermissionlog(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        On Error GoTo L1
        InitModifierLog()

        Dim item As String
        Dim fileno As Short
        fileno = FreeFile()
        FileOpen(fileno, CurrentPath("Activitylog.log", True), OpenMode.Append)
        ' The leading empty line separates this entry from whatever was appended before it.
        PrintLine(fileno, "")
        PrintLine(fileno, Managertask)
        PrintLine(fileno, "Template Name:" & Space(1) & Reportname)

        Print(fileno, "Date and Time:")
        Print(fileno, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(fileno, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(fileno, "Folder\File path:")
        For Each item In pathlst
            PrintLine(fileno, Space(3) & item)
        Next
        PrintLine(fileno, "Accounts:")
        For Each item In selectedAccountlist
            PrintLine(fileno, Space(3) & item)
        Next
        ' Only "Allow", in any case, gets the Allow heading. Every other ACEtype, including empty,
        ' is headed "Deny permission:", and the raw ACEtype value is still written below the list.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(fileno, "Allow permission:")
            For Each item In permissions
                PrintLine(fileno, Space(3) & item)
            Next
        Else
            PrintLine(fileno, "Deny permission:")
            For Each item In permissions
                PrintLine(fileno, Space(3) & item)
            Next
        End If
        PrintLine(fileno, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(fileno, "Applyonto type:" & Space(1) & Applyontotype)
L0:
        If fileno Then FileClose(fileno)
        Exit Sub
L1:
        Resume L0
    End Sub
    ''' <summary>
    ''' Writes a CAP revoke entry. The mode lines come before the path list, the reverse of the
    ''' grant and apply entries.
    ''' </summary>
    Public Sub RevokeCAPlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, ByVal RevokeSpecifiedCAP As Boolean, ByVal Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)
        On Error GoTo L1
        InitModifierLog()

        Dim item As String
        Dim fileno As Short
        fileno = FreeFile()
        FileOpen(fileno, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(fileno, "")
        PrintLine(fileno, Managertask)
        PrintLine(fileno, "Template Name:" & Space(1) & Reportname)

        Print(fileno, "Date and Time:")
        Print(fileno, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(fileno, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))

        PrintLine(fileno, "Revoke Mode:")
        ' RevokeCAP is tested first, so when both flags are true only the "any applied CAP" mode
        ' is logged. When both are false, the entry has a bare "Revoke Mode:" heading with no
        ' mode, sub-folder or file lines.
        If RevokeCAP Then
            PrintLine(fileno, Space(1) & "Revoke any applied CAP from selected shares and folders")
            If Applymode Then
                PrintLine(fileno, Space(1) & "Apply to all the sub-folders.")
            End If
            If IncludeFiles Then
                PrintLine(fileno, Space(1) & "Include files present inside folders.")
            End If
        ElseIf RevokeSpecifiedCAP Then
            PrintLine(fileno, Space(1) & "Revoke a specific CAP from selected shares and folders.")
            If Applymode Then
                PrintLine(fileno, Space(1) & "Apply to all the sub-folders.")
            End If
            If IncludeFiles Then
                PrintLine(fileno, Space(1) & "Include files present inside folders.")
            End If
            ' The policy name is written only in the specific-CAP mode; in the other mode the
            ' policyname argument is ignored.
            PrintLine(fileno, "Policy Name:")
            PrintLine(fileno, Space(3) & policyname)
        End If
        PrintLine(fileno, "Folder\File path:")
        For Each item In pathlst
            PrintLine(fileno, Space(3) & item)
        Next
L0:
        If fileno Then FileClose(fileno)
        Exit Sub
L1:
        Resume L0
    End Sub
    ''' <summary>
    ''' Writes a CAP apply entry: paths, then the policy name, then the chosen options.
    ''' </summary>
    Public Sub ApplyCAPlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), ByVal Reportname As String)
        On Error GoTo L1
        InitModifierLog()


        Dim item, item2 As String
        Dim fileno As Short
        fileno = FreeFile()
        FileOpen(fileno, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(fileno, "")
        PrintLine(fileno, Managertask)
        PrintLine(fileno, "Template Name:" & Space(1) & Reportname)

        Print(fileno, "Date and Time:")
        Print(fileno, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(fileno, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(fileno, "Folder\File path:")
        For Each item In pathlst
            PrintLine(fileno, Space(3) & item)
        Next
        PrintLine(fileno, "Policy Name:")
        PrintLine(fileno, Space(3) & policyname)
        ' An empty options list omits the "Selected Options:" heading altogether. A list that is
        ' Nothing raises an error here, which jumps to L1, so the entry ends after the policy
        ' name.
        If SelectedOptions.Count <> 0 Then
            PrintLine(fileno, "Selected Options:")
            For Each item2 In SelectedOptions
                PrintLine(fileno, Space(3) & item2)
            Next
        End If

' The shared exit closes the log whether the options section was written, skipped or interrupted
' by an error.
L0:
        If fileno Then FileClose(fileno)
        Exit Sub
L1:
        Resume L0
    End Sub

#End Region

End Module
