' Turns SDDL security descriptor strings into readable text. Parse cuts the string at each section
' tag such as "O:" or "D:" and hands each piece to doParse, which writes text only for DACL and
' SACL pieces, one block per ACE with its type, inheritance, permissions and trustee. Permissions
' come either from two-letter right codes or from a hex mask, where checkselectedRightsexist keeps
' narrower rights out once a broader right that covers them is listed. The lookup tables are
' Shared and are filled once, by the first constructor call. DACParse walks sections the same way
' but passes pieces to docustomparse, and logs any failure through WriteToLog.
Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Partial Friend Class SddlParser

        Private _entries As List(Of String)

        ''' <summary>
        ''' Shared lookup tables from SDDL codes to display text; one set serves every instance.
        ''' They are filled with Add, which throws on a repeated dictionary key, so InitializeTables
        ''' must run only once.
        ''' </summary>
        Private Shared _aceTypeNames As New Dictionary(Of String, String)
        Private Shared _aceFlagNames As New Dictionary(Of String, String)
        Private Shared _genericRightNames As New Dictionary(Of String, String)
        Private Shared _fileRightNames As New Dictionary(Of String, String)
        Private Shared _rightMasks As New List(Of String)
        Private Shared _trusteeNames As New Dictionary(Of String, String)
        Private Shared _reservedCodes As New List(Of String)

        ''' <summary>
        ''' A rights field is read code by code when it is one two-letter code or a run of known
        ''' codes such as "GRGX". A hex mask ("0x...") is not.
        ''' </summary>
        Private Shared Function IsRightCodes(ByVal field As String) As Boolean
            ' Examples: "FA" is true by length alone; "GRGX" is true because "GR" is a known code;
            ' "1F01FF" is false because "1F" is not, so an unprefixed mask also takes the hex
            ' path. A two-character mask such as "80" counts as a code and so yields no
            ' Permissions text.
            Return field.Length = 2 OrElse (field.Length Mod 2 = 0 AndAlso Not field.StartsWith("0x", StringComparison.OrdinalIgnoreCase) AndAlso _genericRightNames.ContainsKey(field.Substring(0, 2)))
        End Function

        Sub New()
            _entries = New List(Of String)
            ' The flags table serves as the marker: while it is empty, the shared tables have not
            ' been filled yet.
            If _aceFlagNames.Count = 0 Then
                InitializeTables()
            End If
        End Sub

        ''' <summary>
        ''' Fills every shared table in one pass; a second call would throw on the first duplicate
        ''' key.
        ''' </summary>
        Private Shared Sub InitializeTables()
            _aceTypeNames.Add("A", "Access Allowed")
            _aceTypeNames.Add("D", "Access Denied")
            _aceTypeNames.Add("OA", "Object Access Allowed")
            _aceTypeNames.Add("OD", "Object Access Denied")
            _aceTypeNames.Add("AU", "System Audit")
            _aceTypeNames.Add("AL", "System Alarm")
            _aceTypeNames.Add("OU", "Object System Audit")
            _aceTypeNames.Add("OL", "Object System Alarm")
            _aceTypeNames.Add("SP", "Central Policy ID")
            _aceTypeNames.Add("XA", "Access Allowed Callback")
            _aceTypeNames.Add("XD", "Access Denied Callback")
            _aceTypeNames.Add("XU", "Audit Callback")
            _aceTypeNames.Add("ZA", "Access Allowed Object Callback")


            _aceFlagNames.Add("CI", "Container Inherit")
            _aceFlagNames.Add("OI", "Object Inherit")
            _aceFlagNames.Add("NP", "No Propogate")
            _aceFlagNames.Add("IO", "Inheritance Only")
            _aceFlagNames.Add("ID", "Inherited")
            _aceFlagNames.Add("SA", "Successful Access Audit")
            _aceFlagNames.Add("FA", "Failed Access Audit")

            ' Composite masks come first and single bits after; checkselectedRightsexist relies on
            ' this order, since a broad right must already be listed for the narrower rights it
            ' covers to be dropped.
            _rightMasks.Add("1F01FF")
            _rightMasks.Add("301BF")
            _rightMasks.Add("200A9")
            _rightMasks.Add("20089")
            _rightMasks.Add("116")
            _rightMasks.Add("1")
            _rightMasks.Add("80")
            _rightMasks.Add("8")
            _rightMasks.Add("20")
            _rightMasks.Add("2")
            _rightMasks.Add("4")
            _rightMasks.Add("100")
            _rightMasks.Add("10")
            _rightMasks.Add("40")
            _rightMasks.Add("10000")
            _rightMasks.Add("20000")
            _rightMasks.Add("40000")
            _rightMasks.Add("80000")

            ' Keys are the same uppercase strings as in _rightMasks, because doParse looks names
            ' up by the mask string itself, not by its numeric value.
            _fileRightNames.Add("1F01FF", "Full Control")
            _fileRightNames.Add("301BF", "Modify")
            _fileRightNames.Add("200A9", "ReadAndExecute")
            _fileRightNames.Add("20089", "Read")
            _fileRightNames.Add("116", "Write")
            _fileRightNames.Add("1", "List Folder / Read Data")
            _fileRightNames.Add("80", "Read Attributes")
            _fileRightNames.Add("8", "Read Extended Attributes")
            _fileRightNames.Add("20", "Traverse Folder / Execute File")
            _fileRightNames.Add("2", "Create Files / Write Data")
            _fileRightNames.Add("4", "Create Folders / Append Data")
            _fileRightNames.Add("100", "Write Attributes")
            _fileRightNames.Add("10", "Write Extended Attributes")
            _fileRightNames.Add("40", "Delete Subfolders and Files")
            _fileRightNames.Add("10000", "Delete")
            _fileRightNames.Add("20000", "Read Permissions")
            _fileRightNames.Add("40000", "Change Permissions")
            _fileRightNames.Add("80000", "Take Ownership")

            ' Two-letter access codes; IsRightCodes also uses this table to decide, from the first
            ' two characters, whether a rights field is a run of codes.
            _genericRightNames.Add("GA", "Generic All (Full Control)")
            _genericRightNames.Add("GR", "Generic Read (Read)")
            _genericRightNames.Add("GW", "Generic Write (Write)")
            _genericRightNames.Add("GX", "Generic Execute (Read and Execute)")
            _genericRightNames.Add("RC", "Read Permissions")
            _genericRightNames.Add("SD", "Delete")
            _genericRightNames.Add("WD", "Modify Permissions")
            _genericRightNames.Add("WO", "Modify Owner")
            _genericRightNames.Add("RP", "Read All Properties")
            _genericRightNames.Add("WP", "Write All Properties")
            _genericRightNames.Add("CC", "Create All Child Objects")
            _genericRightNames.Add("DC", "Delete All Child Objects")
            _genericRightNames.Add("LC", "List Contents")
            _genericRightNames.Add("SW", "All Validated Writes")
            _genericRightNames.Add("LO", "List Object")
            _genericRightNames.Add("DT", "Delete Subtree")
            _genericRightNames.Add("CR", "All Extended Rights")
            _genericRightNames.Add("FA", "File All Access (Full Control)")
            _genericRightNames.Add("FR", "File Generic Read (Read)")
            _genericRightNames.Add("FW", "File Generic Write (Write)")
            _genericRightNames.Add("FX", "File Generic Execute (Read and Execute)")
            _genericRightNames.Add("KA", "Key All Access")
            _genericRightNames.Add("KR", "Key Read")
            _genericRightNames.Add("KW", "Key Write")
            _genericRightNames.Add("KX", "Key Execute")

            'Trustees 
            _trusteeNames.Add("AO", "Account Operators")
            ' Two-letter trustee aliases; doParse checks this table first and tries SID
            ' translation only for a trustee field not found here.
            _trusteeNames.Add("RU", "Alias to allow previous Windows 2000")
            _trusteeNames.Add("AN", "Anonymous Logon")
            _trusteeNames.Add("AU", "Authenticated Users")
            _trusteeNames.Add("BA", "Built-in Administrators")
            _trusteeNames.Add("BG", "Built in Guests")
            _trusteeNames.Add("BO", "Backup Operators")
            _trusteeNames.Add("BU", "Built-in Users")
            _trusteeNames.Add("CA", "Certificate Server Administrators")
            _trusteeNames.Add("CG", "Creator Group")
            _trusteeNames.Add("CO", "Creator Owner")
            _trusteeNames.Add("DA", "Domain Administrators")
            _trusteeNames.Add("DC", "Domain Computers")
            _trusteeNames.Add("DD", "Domain Controllers")
            _trusteeNames.Add("DG", "Domain Guests")
            _trusteeNames.Add("DU", "Domain Users")
            _trusteeNames.Add("EA", "Enterprise Administrators")
            _trusteeNames.Add("ED", "Enterprise Domain Controllers")
            _trusteeNames.Add("WD", "Everyone")
            _trusteeNames.Add("PA", "Group Policy Administrators")
            _trusteeNames.Add("IU", "Interactively logged-on user")
            _trusteeNames.Add("LA", "Local Administrator")
            _trusteeNames.Add("LG", "Local Guest")
            _trusteeNames.Add("LS", "Local Service Account")
            _trusteeNames.Add("SY", "Local System")
            _trusteeNames.Add("NU", "Network Logon User")
            _trusteeNames.Add("NO", "Network Configuration Operators")
            _trusteeNames.Add("NS", "Network Service Account")
            _trusteeNames.Add("PO", "Printer Operators")
            _trusteeNames.Add("PS", "Self")
            _trusteeNames.Add("PU", "Power Users")
            _trusteeNames.Add("RS", "RAS Servers group")
            _trusteeNames.Add("RD", "Terminal Server Users")
            _trusteeNames.Add("RE", "Replicator")
            _trusteeNames.Add("RC", "Restricted Code")
            _trusteeNames.Add("SA", "Schema Administrators")
            _trusteeNames.Add("SO", "Server Operators")
            _trusteeNames.Add("SU", "Service Logon User")
        End Sub

        ''' <summary>
        ''' Decides whether a right found in a mask should still be listed: True when none of the
        ''' broader rights that include it is already in lstRights. For example ("Read",
        ''' ["ReadAndExecute"]) gives False, while ("Read", ["Write"]) gives True. A name with no
        ''' Case falls through to False.
        ''' </summary>
        Public Function checkselectedRightsexist(ByVal temprightslist As String, ByVal lstRights As List(Of String)) As Boolean
            Dim tempinfo As String = String.Empty
            Select Case temprightslist
                Case "Full Control"
                    If Not lstRights.Contains("Full Control") Then
                        Return True
                    End If
                Case "Modify"
                    If Not lstRights.Contains("Full Control") Then
                        Return True
                    End If
                Case "ReadAndExecute"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                Case "Read"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then
                        Return True
                    End If
                Case "Write"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                Case "Traverse Folder / Execute File"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then
                        Return True
                    End If
                Case "List Folder / Read Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then
                        Return True
                    End If
                Case "Read Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then
                        Return True
                    End If
                Case "Read Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then
                        Return True
                    End If
                Case "Create Files / Write Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then
                        Return True
                    End If
                Case "Create Folders / Append Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then
                        Return True
                    End If
                Case "Write Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then
                        Return True
                    End If
                Case "Write Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then
                        Return True
                    End If
                Case "Delete Subfolders and Files"
                    If Not lstRights.Contains("Full Control") Then
                        Return True
                    End If
                Case "Delete"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                Case "Read Permissions"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then
                        Return True
                    End If
                Case "Change Permissions"
                    If Not lstRights.Contains("Full Control") Then
                        Return True
                    End If
                Case "Take Ownership"
                    If Not lstRights.Contains("Full Control") Then
                        Return True
                    End If

            End Select
            Return False
        End Function

        ''' <summary>
        ''' Formats one section piece that starts with its tag letter. For "D:(A;;FA;;;BA)" with
        ''' vbCrLf and vbTab it gives "DACL" and "# 1 of 1", then tab-indented lines Type: Access
        ''' Allowed, Permissions: File All Access (Full Control) and Trustee: Built-in
        ''' Administrators, each ending with Seperator. The empty flags field adds no Inheritance
        ''' line.
        ''' </summary>
        Public Function doParse(ByVal subSDDL As String, ByVal Seperator As String, ByVal Seperator2 As String) As String

            Dim parsedText As String = ""
            ' An empty piece throws IndexOutOfRangeException here.
            Dim m As Char = subSDDL.ToCharArray()(0)
            Dim tempstrings As List(Of String) = New List(Of String)
            ' Only DACL and SACL pieces produce text; an owner, group or any other piece returns
            ' an empty string.
            Select Case m
                Case "D"c, "S"c
                    If m = "D"c Then parsedText = parsedText & "DACL" & Seperator Else parsedText = parsedText & "SACL" & Seperator
                    ' Element 0 is the text before the first "(", such as "D:" plus flags like "P"
                    ' or "AI", so ACEs start at index 1 and the count shown is Length - 1.
                    Dim aceStrings() As String = subSDDL.Split("("c)
                    For k As Integer = 1 To aceStrings.Length - 1
                        parsedText = parsedText & "# " & k.ToString() & " of " & (aceStrings.Length - 1).ToString() & Seperator
                        ' Fields by position are type, flags, rights, object GUID, inherited
                        ' object GUID and trustee; reading a field past the end of a short ACE
                        ' throws IndexOutOfRangeException.
                        Dim subSplit() As String = aceStrings(k).TrimEnd(")"c).Split(New Char() {";"c})
                        parsedText = parsedText & ""

                        If _aceTypeNames.ContainsKey(subSplit(0)) Then
                            parsedText = parsedText & Seperator2 + "Type" + ": " & _aceTypeNames.Item(subSplit(0)) & Seperator
                        End If

                        ' The whole flags field is one lookup key, so only a field holding exactly
                        ' one flag, such as "CI", yields an Inheritance line; "OICI" yields none.
                        If _aceFlagNames.ContainsKey(subSplit(1)) Then
                            parsedText = parsedText & Seperator2 + "Inheritance" + ": " & _aceFlagNames.Item(subSplit(1)) & Seperator
                        End If
                        Dim rights As String
                        ' A two-character field, or a run of two-letter codes such as "GRGX", is
                        ' read code by code. An unknown code, or a field shorter than two
                        ' characters, gives no Permissions text, only the separator below.
                        If IsRightCodes(subSplit(2)) Then
                            For i = 0 To subSplit(2).Length - 1 Step 2
                                rights = subSplit(2).Substring(i, 2)
                                If _genericRightNames.ContainsKey(rights) Then
                                    ' The label goes only with the first code, and later codes are
                                    ' appended after "|". If the first code is unknown, later
                                    ' known codes are still appended with "|" and no label. "GRGX"
                                    ' gives "Permissions: Generic Read (Read)|Generic Execute
                                    ' (Read and Execute)".
                                    If i = 0 Then

                                        parsedText = parsedText & Seperator2 + "Permissions" + ": " & _genericRightNames.Item(rights)

                                    Else
                                        parsedText = parsedText & "|" & _genericRightNames.Item(rights)
                                    End If

                                End If
                            Next
                        ElseIf subSplit(2).Length > 2 Then
                            Dim Paccess As String = subSplit(2).Substring(0, subSplit(2).Length)
                            ' Parses the whole field as base 16. Convert accepts a "0x" prefix,
                            ' throws FormatException on non-hex text and OverflowException above
                            ' eight digits, and doParse catches neither.
                            Dim PaccessInt As Integer = Convert.ToInt32(Paccess, 16)
                            Dim Perms As String = ""
                            tempstrings.Clear()
                            For Each Pacces As String In _rightMasks
                                Dim iPaccess As Integer = Convert.ToInt32(Pacces, 16)
                                ' A mask matches when all of its bits are set. For 0x200A9, 1F01FF
                                ' and 301BF fail, and 200A9 matches and is added first. 20089, 1,
                                ' 80, 8, 20 and 20000 also match, but each is dropped because
                                ' ReadAndExecute is listed, so the text is "ReadAndExecute".
                                If (PaccessInt And iPaccess) = iPaccess Then
                                    If _fileRightNames.ContainsKey(Pacces) Then
                                        ' The first match is added without a check; Count converts
                                        ' to True when nonzero.
                                        If tempstrings.Count Then
                                            If checkselectedRightsexist(_fileRightNames.Item(Pacces), tempstrings) Then
                                                tempstrings.Add(_fileRightNames.Item(Pacces))
                                            End If
                                        Else
                                            tempstrings.Add(_fileRightNames.Item(Pacces))
                                        End If
                                    End If

                                End If
                            Next
                            ' Joins the kept names with ", " in mask order.
                            For Each righstr As String In tempstrings
                                If Not String.Equals(Perms, String.Empty) Then
                                    Perms = Perms & ", " & righstr
                                Else
                                    Perms = Perms & righstr
                                End If
                            Next
                            ' When no mask matched, as for 0x0, the label is written with nothing
                            ' after it.
                            parsedText = parsedText & Seperator2 + "Permissions" + ": " & Perms
                        End If
                        parsedText = parsedText + Seperator
                        If _trusteeNames.ContainsKey(subSplit(5)) Then
                            parsedText = parsedText & Seperator2 + "Trustee" + ": " & _trusteeNames.Item(subSplit(5)) & Seperator
                        Else

                            Try
                                ' SecurityIdentifier throws ArgumentException for text that is not
                                ' a SID string, and Translate throws IdentityNotMappedException
                                ' when no account matches; either way the Catch writes the raw
                                ' field.
                                Dim sid As New System.Security.Principal.SecurityIdentifier(subSplit(5))
                                parsedText = parsedText & Seperator2 + "Trustee" + ": " & sid.Translate(GetType(System.Security.Principal.NTAccount)).ToString & Seperator
                            Catch ex As Exception
                                parsedText = parsedText & Seperator2 + "Trustee" + ": " & subSplit(5) & Seperator
                            End Try
                        End If

                    Next
            End Select

            Return parsedText
        End Function

        Public Function Parse(ByVal SDDL As String) As String
            ' Default layout puts each item on its own line, with details indented by a tab.
            Return Parse(SDDL, vbCrLf, vbTab)
        End Function

        Public Function Parse(ByVal SDDL As String, ByVal Seperator As String, ByVal Seperator2 As String) As String

            If _aceTypeNames Is Nothing Then
                InitializeTables()
            End If
            Dim tmp As String
            Dim ParsedText As String = ""
            Dim startIndex As Integer = 0
            Dim Lastspace As Integer = 0
            Dim nextspace As Integer = 0
            Do

                ' Each pass finds the next colon and steps back one to the tag letter before it,
                ' so nextspace marks where the next section starts. For "O:BAG:SYD:(A;;FA;;;BA)"
                ' the passes yield "O:BA" and "G:SY", and the tail after the loop is
                ' "D:(A;;FA;;;BA)".
                nextspace = SDDL.IndexOf(":"c, Lastspace) - 1
                startIndex = Lastspace
                ' IndexOf returns -1 when no colon remains, which gives -2 and ends the walk with
                ' startIndex just past the last tag's colon.
                If nextspace < 0 Then Exit Do
                ' nextspace is 0 only on the first pass, when the string opens with a one-letter
                ' tag and there is no earlier section to emit.
                If nextspace <> 0 Then
                    ' Takes everything from the current tag letter, two characters before
                    ' startIndex, up to but not including the next tag letter.
                    tmp = SDDL.Substring(startIndex - 2, nextspace - startIndex + 2)
                    ParsedText = ParsedText & doParse(tmp, Seperator, Seperator2)
                End If

                Lastspace = nextspace + 2
            Loop
            ' The last section runs to the end of the string. The SDDL must start with a
            ' one-letter tag and a colon, as in "O:"; with no colon, or a first colon past index
            ' 1, startIndex - 2 is negative and Substring throws ArgumentOutOfRangeException.
            tmp = SDDL.Substring(startIndex - 2)

            ParsedText = ParsedText & doParse(tmp, Seperator, Seperator2)
            Return ParsedText
        End Function
        ''' <summary>
        ''' Walks sections like Parse but sends each piece to docustomparse and collects its
        ''' non-empty results into a list. Any exception stops the walk and is logged through
        ''' WriteToLog, and the items gathered so far are returned.
        ''' </summary>
        Public Function DACParse(ByVal SDDL As String) As List(Of String)

            Dim tempstring As List(Of String) = New List(Of String)
            Dim customsddltext As String = String.Empty
            If _aceTypeNames Is Nothing Then
                InitializeTables()
            End If

            Dim tmp As String
            Dim startIndex As Integer = 0
            Dim lastSpace As Integer = 0
            Dim nextSpace As Integer = 0
            Dim i As Integer = 0
            Try
                Do


                    nextSpace = SDDL.IndexOf(":"c, lastSpace) - 1
                    i += 1
                    startIndex = lastSpace
                    ' Caps the walk at three passes. The fourth pass has already set startIndex,
                    ' so the tail after the loop holds that section and everything after it. For
                    ' "O:..G:..D:..S:.." the loop handles owner and group, and DACL and SACL reach
                    ' docustomparse together.
                    If i > 3 Then Exit Do
                    If nextSpace < 0 Then Exit Do
                    If nextSpace <> 0 Then
                        tmp = SDDL.Substring(startIndex - 2, nextSpace - startIndex + 2)
                        customsddltext = docustomparse(tmp)
                        If Not String.IsNullOrEmpty(customsddltext) Then
                            tempstring.Add(customsddltext)
                        End If
                    End If

                    lastSpace = nextSpace + 2
                Loop
                tmp = SDDL.Substring(startIndex - 2)
                ' Unlike results inside the loop, the tail result is added even when empty.
                tempstring.Add(docustomparse(tmp))
            Catch ex As Exception
                ' The log line names this class path and method; whatever was collected before the
                ' failure is still returned.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "DACParse")
            End Try
            Return tempstring
        End Function

        ''' <summary>
        ''' Appends one line per call to NTFSSecurityManagerErrorLog.Log at the path CurrentPath
        ''' gives for that name. The line holds month-day-year, 24-hour time, three spaces,
        ''' object-function, then the error number and message separated by tabs.
        ''' </summary>
        Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)

            ' Any failure, including one in InitLog or FileOpen, jumps to ErrHandler instead of
            ' reaching the caller.
            On Error GoTo ErrHandler

            InitLog()

            Dim lFilenum As Short

            'Open the log file for writing
            lFilenum = FreeFile()
            FileOpen(lFilenum, CurrentPath("NTFSSecurityManagerErrorLog.Log"), OpenMode.Append)

            Dim msg_len As Short

            msg_len = 90 - Len(aObjectName & "-" & aFunctionName)
            ' Print writes without a line end, so date, time and the rest form one line that only
            ' PrintLine ends. Hour gives 0 to 23.
            Print(lFilenum, DateAndTime.Month(Now).ToString("00") & "-" & Now.Day.ToString("00") & "-" & DateAndTime.Year(Now).ToString("0000"))
            Print(lFilenum, " " & DateAndTime.Hour(Now).ToString("00") & ":" & DateAndTime.Minute(Now).ToString("00") & ":" & DateAndTime.Second(Now).ToString("00"))
            PrintLine(lFilenum, Space(3) & aObjectName & "-" & aFunctionName & vbTab & aErrorNumber & vbTab & aErrorMessage)

CloseFile:
            ' A Short compared with Nothing means 0, and FreeFile does not return 0, so the file
            ' is closed only once a number was taken.
            If lFilenum <> Nothing Then
                FileClose(lFilenum)
            End If

            Exit Sub

ErrHandler:
            ' Resume continues at CloseFile, so an error partway through the write still reaches
            ' the close step.
            Resume CloseFile

        End Sub

    End Class
End Class
End Namespace
