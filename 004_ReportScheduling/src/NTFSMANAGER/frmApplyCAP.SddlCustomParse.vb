' Turns one ACL section of an SDDL string into readable text and writes a header into an error log
' file. `docustomparse` accepts only sections that start with "D" or "S", and decodes only "D"
' sections. It splits the section into ACEs and looks up each field in name tables: ACE type,
' inheritance flags, rights and trustee. Rights come either as two-letter codes or as a hex mask
' tested against `_rightMasks`. `CurrentPath` builds every log path from `_basePath`, so
' `_basePath` must be set before `InitLog` runs.
Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    Partial Friend Class SddlParser
        Dim _basePath As String
        ''' <summary>
        ''' With On Error Resume Next, any failure to open or write the log is silently ignored and
        ''' the method simply returns.
        ''' </summary>
        Public Sub InitLog()
            On Error Resume Next

            Dim nLFile As Short
            Dim FileExist As Boolean

            'Opening Log File
            nLFile = FreeFile
            ' True when `Dir` finds no such file, so the header block is written only when the log
            ' is being created.
            FileExist = Len(Dir(CurrentPath("NTFSSecurityManagerErrorLog.Log"), vbNormal)) = 0
            FileOpen(nLFile, CurrentPath("NTFSSecurityManagerErrorLog.Log"), OpenMode.Append)
            If FileExist = True Then
                PrintLine(nLFile, Space$(24) & "NTFS Security Manager v2.2" & Space$(1))
                PrintLine(nLFile, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(nLFile, "Copyright © 2012-2013 Pelvera Software Systems Private Limited. All Rights Reserved.")
                PrintLine(nLFile, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(nLFile, "Current Server   : " & Environ("COMPUTERNAME"))
                PrintLine(nLFile, "Operating System : " & My.Computer.Info.OSFullName)
                PrintLine(nLFile, "-----------------------------------------------------------------------------------------------------------")
            End If
            FileClose(nLFile)
        End Sub
        ''' <summary>
        ''' Adds a backslash only when `_basePath` lacks a trailing one, so "C:\Logs" and "C:\Logs\"
        ''' both give "C:\Logs\name.log".
        ''' </summary>
        Function CurrentPath(ByRef strFileName As String) As String
            CurrentPath = _basePath & IIf(Strings.Right(_basePath, 1) = "\", "", "\") & strFileName
        End Function

        ''' <summary>
        ''' The input must be non-empty, because character 0 is read directly. Each decoded ACE
        ''' becomes "Label: value#" segments, and ACEs are joined with "&amp;&amp;".
        ''' </summary>
        Function docustomparse(ByVal subSDDL As String) As String

            Dim returntext As String = ""
            Dim permissionList As New List(Of String)
            Select Case subSDDL.ToCharArray()(0)
                Case "D", "S"

                ' Any section not starting with "D" or "S" returns an empty string. An "S" section
                ' passes this check but is not decoded below, so it also yields an empty string.
                Case Else
                    Return returntext
            End Select
            If subSDDL.ToCharArray()(0) = "D" Then
                ' Element 0 is the text before the first "(" (the header and flags), so ACEs start
                ' at index 1. For example, "(A;CI;FA;;;BA)" gives fields "A", "CI", "FA", "", "",
                ' "BA" after the ")" is trimmed.
                Dim subgroup() = subSDDL.Split("(")
                For index = 1 To subgroup.Length - 1
                    Dim subpart1 = subgroup(index).TrimEnd(")").Split(";")
                    ' Skips fragments with no ";", which are not ACE bodies.
                    If subpart1.Length > 1 Then
                        If Not String.IsNullOrEmpty(returntext) Then
                            returntext = returntext & "&&"
                        End If
                        If _aceTypeNames.ContainsKey(subpart1(0)) Then
                            returntext = returntext & "Type: " & _aceTypeNames(subpart1(0)) & "#"
                        End If
                        If _aceFlagNames.ContainsKey(subpart1(1)) Then
                            returntext = returntext & "Inheritance: " & _aceFlagNames(subpart1(1)) & "#"
                        End If
                        If IsRightCodes(subpart1(2)) Then
                            permissionList.Clear()
                            ' Reads the rights field in two-character codes, so "GRGW" gives "GR"
                            ' then "GW", joined by "|" after the "Permissions: " label.
                            For indexpermission = 0 To subpart1(2).Length - 1 Step 2
                                Dim readtext = subpart1(2).Substring(indexpermission, 2)
                                If _genericRightNames.ContainsKey(readtext) Then
                                    If indexpermission = 0 Then
                                        returntext = returntext & "Permissions: " & _genericRightNames(readtext)
                                    Else
                                        returntext = returntext & "|" & _genericRightNames(readtext)
                                    End If
                                End If
                            Next
                            returntext = returntext & "#"
                        ElseIf subpart1(2).Length > 2 Then
                            permissionList.Clear()
                            Dim str As String = subpart1(2).Substring(0, subpart1(2).Length)
                            Dim val As Int64 = Convert.ToInt32(str, 16)
                            Dim returnstring As String = ""
                            For Each reg In _rightMasks
                                Dim nval = Convert.ToInt32(reg, 16)
                                ' A mask counts as present only when all of its bits are set in
                                ' the value. For example, value &H1200A9 contains &H1 but not &H2.
                                If (val And nval) = nval Then
                                    If _fileRightNames.ContainsKey(reg) Then
                                        If permissionList.Count <> 0 Then
                                            ' After the first name, each further name is added
                                            ' only if `checkselectedRightsexist` approves it
                                            ' against the names collected so far.
                                            If checkselectedRightsexist(_fileRightNames(reg), permissionList) Then
                                                permissionList.Add(_fileRightNames(reg))
                                            End If
                                        Else
                                            permissionList.Add(_fileRightNames(reg))
                                        End If

                                    End If
                                End If
                            Next
                            For Each strtemp In permissionList
                                If Not Equals(returnstring, String.Empty) Then
                                    returnstring = returnstring & ", " & strtemp
                                Else
                                    returnstring = returnstring & strtemp
                                End If
                            Next
                            returntext = returntext & "Permissions:" & returnstring & "#"
                        End If
                        ' Field 5 is the trustee. Known aliases map through `_trusteeNames`;
                        ' otherwise the field is parsed as a SID and translated to an account
                        ' name.
                        If _trusteeNames.ContainsKey(subpart1(5)) Then
                            returntext = returntext & "Trustee:" & _trusteeNames(subpart1(5)) & "#"
                        Else
                            Try
                                Dim sid As New System.Security.Principal.SecurityIdentifier(subpart1(5))
                                returntext = returntext & "Trustee: " & sid.Translate(GetType(System.Security.Principal.NTAccount)).ToString
                            Catch ex As Exception
                                returntext = returntext & "Trustee: " & subpart1(5)
                            End Try
                        End If
                    End If
                Next
            End If

            docustomparse = returntext

        End Function
    End Class
End Class
End Namespace
