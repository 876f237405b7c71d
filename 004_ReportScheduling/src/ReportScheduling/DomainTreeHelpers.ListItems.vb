' Helpers that remove entries by name from a tree view or a grid, check or uncheck every item of a
' checked list, and search a list without regard to case. One more fills a TaskSchedule with
' default values and then confirms that the scheduler component can be created. All controls
' arrive as late-bound Object parameters, which Option Strict Off permits.
Option Strict Off
Option Explicit On
Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' Only the top-level Nodes collection is scanned, with an exact, case-sensitive text match, so
    ''' every matching node is removed. For nodes A, B, A with name A: index 0 is removed, giving B,
    ''' A; the scan restarts, removes index 1, and stops with B.
    ''' </summary>
    Public Sub RemoveReportFromTree(ByRef TreeView As Object, ByRef strReportName As String)
        '------------------------------------------------------------------------------------'
        'Function/Sub Name      :       RemoveReportFromTree() 
        'Description            :       To remove a report from Tree view
        'Created On             :       03-Jun-2008
        '------------------------------------------------------------------------------------'
        Dim intCount As Short
        Dim strReport As String
        With TreeView
            intCount = 0
            Do While intCount <= .Nodes.Count - 1
                strReport = .Nodes(intCount).Text
                If strReport = strReportName Then
                    .Nodes.Remove(intCount)
                    ' Removal shifts later nodes down one index, so the scan restarts from the
                    ' first node instead of skipping the node that moved into this slot.
                    intCount = 0
                Else
                    intCount = intCount + 1
                End If
            Loop
        End With
    End Sub

    ''' <summary>
    ''' Compares only column 0 and never row 0, so a name in row 0 is left in place; every later
    ''' matching row is removed.
    ''' </summary>
    Public Sub RemoveReportFromGrid(ByRef Grd As Object, ByRef strReportName As String)
        '------------------------------------------------------------------------------------'
        'Function/Sub Name      :       RemoveReportFromGrid() 
        'Description            :       To remove a report from Grid
        'Created On             :       03-Jun-2008
        '------------------------------------------------------------------------------------'
        Dim intCount As Short
        With Grd
            intCount = 1
            Do While intCount < .Rows
                If .TextMatrix(intCount, 0) = strReportName Then
                    .RemoveItem(intCount)
                    ' RemoveItem shifts the rows below up, so scanning restarts at row 1.
                    intCount = 1
                Else
                    intCount = intCount + 1
                End If
            Loop
        End With
    End Sub

    ''' <summary>
    ''' Sets every item's checked state to blnSelect; for an empty list the loop runs from 0 to -1
    ''' and does nothing.
    ''' </summary>
    Public Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)
        '------------------------------------------------------------------------------------'
        'Function/Sub Name      :       SetSelected() 
        'Description            :       To set the value as selected in a checked list box
        'Created On             :       03-Jun-2008
        '------------------------------------------------------------------------------------'
        Dim iIdx As Short
        For iIdx = 0 To CShort(ListBox.Items.Count - 1)
            ListBox.SetItemChecked(iIdx, blnSelect)
        Next iIdx
    End Sub

    ''' <summary>
    ''' Both sides are upper-cased, so "abc" matches "ABC"; the first match wins and a later
    ''' duplicate is never reported.
    ''' </summary>
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean
        '------------------------------------------------------------------------------------'
        'Function/Sub Name      :       IsItemPresentInList() 
        'Description            :       To check whether the given item is present in listbox
        'Created On             :       03-Jun-2008
        '------------------------------------------------------------------------------------'
        Dim iIdx As Short
        ' Set first so that Exit Function on a match returns True.
        IsItemPresentInList = True
        For iIdx = 0 To CShort(SourceControl.Items.Count - 1)
            If UCase(SourceControl.Items(iIdx).ToString()) = UCase(strItem) Then
                ' An omitted varIndex stays Nothing and receives no index.
                If Not IsNothing(varIndex) Then
                    varIndex = iIdx
                End If
                Exit Function
            End If
        Next iIdx
        ' Reached only when nothing matched, including an empty list.
        IsItemPresentInList = False
    End Function

    ''' <summary>
    ''' A Nothing argument returns False untouched. Otherwise the fields are filled before the
    ''' component check, so they stay filled even when the function returns False.
    ''' </summary>
    Public Function GetDefaultSchedule(ByRef ATaskInfo As TaskSchedule) As Boolean
        '------------------------------------------------------------------------------------'
        'Function/Sub Name      :       GetDefaultSchedule
        'Description            :       To fill the task info with a default schedule
        'Created On             :       03-Jun-2008
        '------------------------------------------------------------------------------------'
        On Error Resume Next

        Dim mIdx As Short, Idx As Short
        Dim objScheduler As Object
        Dim varMonths As Object

        If ATaskInfo Is Nothing Then Exit Function

        With ATaskInfo
            .m_strRunAs = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            ' The start time is 300 seconds, that is five minutes, after the current time.
            .m_strStartTime = DateAdd(DateInterval.Second, 300, Now)
            .m_strStartDate = FormatDateTime(Today, DateFormat.GeneralDate)
            .m_blnEndDate = False
            .m_blnRepeat = False
            .m_varMonthsSel = ""
            .m_lScheduleType = 0
            varMonths = GetMonthNames()

            If Not IsNothing(varMonths) Then
                Idx = UBound(varMonths)
                For mIdx = 0 To Idx
                    ' For names Jan and Feb this builds "JAN | FEB": the separator goes only
                    ' between entries, because the last index adds none.
                    .m_varMonthsSel = .m_varMonthsSel & UCase(varMonths(mIdx))
                    If mIdx < Idx Then
                        .m_varMonthsSel = .m_varMonthsSel & " | "
                    End If
                Next
            End If

            .m_strPassword = "."
        End With

        ' Cleared so that Err.Number reflects only the CreateObject call.
        Err.Clear()
        objScheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        If Err.Number <> 0 Then
            MsgBox("Unable to create schedule component.", MsgBoxStyle.Critical, "NTFS Security Manager")
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetDefaultSchedule")
            Err.Clear()
            GetDefaultSchedule = False
            Exit Function
        End If

        '-Market the handle as passed 
        '- It's very important. The COM+ component running in separate context won't allow the 
        '- current instance of NTFS Security Manager to UI
        objScheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
        ' Any error from setting ScheduleHandle is discarded, so reaching here always returns
        ' True.
        Err.Clear()
        objScheduler = Nothing
        GetDefaultSchedule = True

    End Function
End Module
End Namespace
