' Turns NTFS access masks and account SIDs into the text the built-in reports print, and routes an
' account to a local-group or domain-controller membership lookup. InterpretAccessMask condenses a
' mask into one summary, either Full Control or Special Access with letter tokens. The other
' Interpret functions and TranslateAccessMask list each individual right, each name followed by
' "#". Generic bits are either matched as exact values or expanded through
' MapGenericRightsToFileSystemRights and then listed by TranslateAccessMask. TranslateAccountSid
' resolves a SID to domain\name text and uses GetSidUsage for the type label. All methods except
' MapGenericRightsToFileSystemRights catch errors and log them through mGlob instead of throwing.
Imports NTFSManagerCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Returns "Full Control" or "Special Access(...)" with hyphen-joined letter tokens, where each
    ''' token stands for a group of bits rather than one right. For example, ReadAndExecute plus
    ''' Synchronize (131241 + 1048576) passes R, X and L but fails W (it has no write bits) and M,
    ''' so the result is "Special Access(R-X-L)". A mask that earns no token gives "Special
    ''' Access()". On an exception the result is an empty string, because both assignments to
    ''' strAccessMaskVal are the last step of their branch.
    ''' </summary>
    Private Function InterpretAccessMask(ByVal strAccessMask As FileSystemRights) As String
        Dim strAccessMaskVal As String : strAccessMaskVal = String.Empty
        Dim strAccessMaskString As String : strAccessMaskString = String.Empty
        Try
            ' FullControl is a composite of every specific right plus Synchronize, so this test
            ' needs all of those bits at once. A mask that lacks only Synchronize falls through to
            ' the token checks below.
            If ((strAccessMask And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl) Then
                strAccessMaskVal += "Full Control"
            Else
                'R
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    ' R needs ReadData, ReadAttributes, ReadExtendedAttributes and ReadPermissions
                    ' together; if any one is missing, the token is dropped.
                    strAccessMaskString += "R-"
                End If

                'W
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData And (strAccessMask And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData And (strAccessMask And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    ' W needs all four write bits and also ReadPermissions, so a write-only mask
                    ' without ReadPermissions earns no W.
                    strAccessMaskString += "W-"
                End If

                'X
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadAndExecute) = System.Security.AccessControl.FileSystemRights.ReadAndExecute And (strAccessMask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                    ' ReadAndExecute is itself a composite of ReadData, ReadExtendedAttributes,
                    ' ExecuteFile, ReadAttributes and ReadPermissions. X therefore needs the whole
                    ' read set as well. That is the same set of bits the L check ends up testing,
                    ' so X and L are either both added or both left out.
                    strAccessMaskString += "X-"
                End If

                'D
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
                    ' D, P and O each test a single bit: Delete, ChangePermissions and
                    ' TakeOwnership.
                    strAccessMaskString += "D-"
                End If

                'P
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
                    strAccessMaskString += "P-"
                End If

                'O
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
                    strAccessMaskString += "O-"
                End If

                'L
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData And ((strAccessMask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData And (strAccessMask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile And (strAccessMask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes And (strAccessMask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions) Then
                    strAccessMaskString += "L-"
                End If

                '-----Modify-------
                'M
                If (strAccessMask And System.Security.AccessControl.FileSystemRights.Modify) = System.Security.AccessControl.FileSystemRights.Modify Then
                    ' Modify is ReadAndExecute plus the four write bits plus Delete (197055), so
                    ' any mask that earns M has already earned R, W, X, D and L.
                    strAccessMaskString += "M-"
                End If

                'Now Retrieve all this string
                If strAccessMaskString.EndsWith("-") Then
                    ' Every token ends in "-", so whenever a token was added, LastIndexOf finds
                    ' the final hyphen and Remove cuts the string there: "R-X-L-" becomes "R-X-L".
                    ' With no tokens the string stays empty and this step is skipped.
                    Dim nHyphenPos As Int32 = 0
                    nHyphenPos = strAccessMaskString.LastIndexOf("-")
                    strAccessMaskString = strAccessMaskString.Remove(nHyphenPos)
                End If
                ' Tokens are appended in a fixed order, so this exact text appears only when every
                ' check above passed. None of the tokens tests Synchronize or
                ' DeleteSubdirectoriesAndFiles, so the latter is also required before a mask that
                ' earns every token is reported as Full Control. Synchronize is not: a deny Full
                ' Control entry is stored without it.
                If String.Equals(strAccessMaskString, "R-W-X-D-P-O-L-M") AndAlso (strAccessMask And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    strAccessMaskVal += "Full Control"
                    Exit Try
                Else
                    ' Reached when any token is missing, or when every token is present but
                    ' DeleteSubdirectoriesAndFiles is not. The surviving tokens are shown inside
                    ' the parentheses.
                    strAccessMaskVal += "Special Access(" + strAccessMaskString + ")"
                End If
            End If
        Catch ex As Exception
            ' After logging, the Return below still runs and hands back whatever strAccessMaskVal
            ' holds.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMask")
        End Try
        Return strAccessMaskVal
    End Function

    ''' <summary>
    ''' Fills strUser with "domain\name" (or just the name when there is no domain) and
    ''' SidTypeString with a type label. systemName is passed unchanged to both LookupAccountSid
    ''' calls. Results come back only through the two ByRef arguments.
    ''' </summary>
    Private Function TranslateAccountSid(ByVal sid As System.Security.Principal.SecurityIdentifier, ByVal systemName As String, ByRef strUser As String, ByRef SidTypeString As String) As Boolean
        ' New Byte(100) allocates 101 bytes, which is room for the largest binary SID (68 bytes);
        ' GetBinaryForm writes the SID from offset 0.
        Dim nSid As Byte() = New Byte(100) {}
        Dim nSize As Integer
        Dim cbUser As Integer
        Dim strRet As String = ""
        Dim pe As Long = 0
        Dim SidType As Long
        Dim strDomain As String
        Dim strUserSid As String = String.Empty
        strDomain = String.Empty
        cbUser = 0
        nSize = 0
        Try
            strUser = ""
            sid.GetBinaryForm(nSid, 0)
            ' The first lookup passes empty buffers with both lengths at 0. Only the lengths it
            ' leaves in cbUser and nSize are used, to size the buffers for the second call.
            pe = LookupAccountSid(systemName, nSid, strUserSid, cbUser, strDomain, nSize, SidType)
            ' Each buffer is filled with spaces and made one character longer than the length
            ' reported by the first call.
            strUserSid = StrDup(cbUser + 1, " ")
            strDomain = StrDup(nSize + 1, " ")
            pe = LookupAccountSid(systemName, nSid, strUserSid, cbUser, strDomain, nSize, SidType)
            ' The lengths from the second call cut off the space padding. When the domain is empty
            ' the text starts with a backslash, for example nSize 0 and name "Everyone" gives
            ' "\Everyone".
            strRet = strDomain.Substring(0, nSize) + "\" + strUserSid.Substring(0, cbUser)
            If strRet.StartsWith("\") Then
                ' With no domain part, every backslash is removed and the text is trimmed:
                ' "\Everyone" becomes "Everyone", and a bare "\" becomes empty.
                strRet = Trim(strRet.Replace("\", ""))
            End If
            ' An empty result, meaning neither a name nor a domain came back, is reported as
            ' UNKNOWN_ACCOUNT.
            If String.IsNullOrEmpty(strRet) Then
                strUser = UNKNOWN_ACCOUNT
            Else
                strUser = strRet
            End If
            ' SidType holds the number filled in by the second lookup; GetSidUsage turns it into
            ' text.
            GetSidUsage(SidType, SidTypeString)
        Catch ex As Exception
            ' On failure strUser keeps the empty value assigned at the start of the Try, and
            ' SidTypeString is left as the caller passed it.
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSid")
            strRet = ""
        Finally
            strUserSid = Nothing
            strDomain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a SID-type number to a fixed label for values 1 through 8. Any other value, including
    ''' 0, produces an empty string.
    ''' </summary>
    Overloads Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
        Try
            SidType = ""
            Select Case iType
                Case 1
                    SidType = "User"
                Case 2
                    SidType = "Group"
                Case 3
                    SidType = "Domain Sid"
                Case 4
                    SidType = "Alias"
                Case 5
                    SidType = "Well Known Sid"
                Case 6
                    SidType = "Deleted Account"
                Case 7
                    SidType = "Unknown"
                Case 8
                    SidType = "Computer"
                Case Else
                    SidType = ""
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSidUsage")
        End Try
    End Sub

#Region "Translate Access Mask for Special Access Permissions"

    ''' <summary>
    ''' Lists each specific right in the mask by display name, in the fixed order of the checks
    ''' below rather than bit order. For example, ReadAndExecute plus Synchronize gives "Traverse
    ''' Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read
    ''' Permissions#". Synchronize and generic bits have no check of their own, so a mask made only
    ''' of those returns an empty string.
    ''' </summary>
    Private Function InterpretAccessMaskEffectiveRights(ByVal mask As FileSystemRights) As String
        '0x20-->Traverse Folder / Execute File
        '0x1-->List Folder / Read Data
        '0x80-->Read Attributes
        '0x8-->Read Extended Attributes
        '0x2-->Create Files / Write Data
        '0x4-->Create Folders / Append Data
        '0x100-->Write Attributes
        '0x10-->Write Extended Attributes
        '0x40-->Delete Subfolders and Files
        '0x10000-->Delete
        '0x20000-->Read Permissions
        '0x40000-->Change Permissions
        '0x80000-->Take Ownership
        Dim strRet As String = String.Empty
        Dim rType As System.Text.StringBuilder
        rType = New StringBuilder
        ' The separator also follows the last name, so every non-empty result ends in "#".
        Dim sep As String = "#"

        Try
            'Full Control
            If (mask And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl Then
                ' Full Control needs every bit of the FullControl composite, Synchronize included.
                ' When it matches, no individual rights are listed.
                rType.Append("Full Control").Append(sep)
            Else
                '0x20-->Traverse Folder / Execute File
                If (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile AndAlso (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                    rType.Append("Traverse Folder / Execute File").Append(sep)
                End If

                '0x1-->List Folder / Read Data
                If (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData AndAlso (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
                    rType.Append("List Folder / Read Data").Append(sep)
                End If

                '0x80-->Read Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes Then
                    rType.Append("Read Attributes").Append(sep)
                End If

                '0x8-->Read Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Then
                    rType.Append("Read Extended Attributes").Append(sep)
                End If

                '0x2-->Create Files / Write Data
                If (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData AndAlso (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
                    rType.Append("Create Files / Write Data").Append(sep)
                End If

                '0x4-->Create Folders / Append Data
                If (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData AndAlso (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
                    rType.Append("Create Folders / Append Data").Append(sep)
                End If

                '0x100-->Write Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes Then
                    rType.Append("Write Attributes").Append(sep)
                End If

                '0x10-->Write Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Then
                    rType.Append("Write Extended Attributes").Append(sep)
                End If

                '0x40-->Delete Subfolders and Files
                If (mask And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    rType.Append("Delete Subfolders and Files").Append(sep)
                End If

                '0x10000-->Delete
                If (mask And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
                    rType.Append("Delete").Append(sep)
                End If

                '0x20000-->Read Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    rType.Append("Read Permissions").Append(sep)
                End If

                '0x40000-->Change Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
                    rType.Append("Change Permissions").Append(sep)
                End If

                '0x80000-->Take Ownership
                If (mask And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
                    rType.Append("Take Ownership").Append(sep)
                End If

            End If
            ' strRet is assigned only here, so an exception earlier in the Try returns an empty
            ' string.
            strRet = rType.ToString()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRights")
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Produces the same listing as InterpretAccessMaskEffectiveRights, then handles a few exact
    ''' mask values afterwards. A mask equal to 268435456 that produced no names becomes "Full
    ''' Control#". Masks exactly equal to -1610612736 or -536805376 have their whole result replaced
    ''' with "Read and ExecuteM#" or "ModifyM#".
    ''' </summary>
    Private Function InterpretAccessMaskEffectiveRightsSearch(ByVal mask As FileSystemRights) As String
        '0x20-->Traverse Folder / Execute File
        '0x1-->List Folder / Read Data
        '0x80-->Read Attributes
        '0x8-->Read Extended Attributes
        '0x2-->Create Files / Write Data
        '0x4-->Create Folders / Append Data
        '0x100-->Write Attributes
        '0x10-->Write Extended Attributes
        '0x40-->Delete Subfolders and Files
        '0x10000-->Delete
        '0x20000-->Read Permissions
        '0x40000-->Change Permissions
        '0x80000-->Take Ownership
        Dim strRet As String = String.Empty
        Dim rType As System.Text.StringBuilder
        rType = New StringBuilder
        Dim sep As String = "#"
        Try
            'Full Control
            If (mask And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl Then
                rType.Append("Full Control").Append(sep)
            Else

                '0x20-->Traverse Folder / Execute File
                If (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile AndAlso (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                    rType.Append("Traverse Folder / Execute File").Append(sep)
                End If

                '0x1-->List Folder / Read Data
                If (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData AndAlso (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
                    rType.Append("List Folder / Read Data").Append(sep)
                End If

                '0x80-->Read Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes Then
                    rType.Append("Read Attributes").Append(sep)
                End If

                '0x8-->Read Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Then
                    rType.Append("Read Extended Attributes").Append(sep)
                End If

                '0x2-->Create Files / Write Data
                If (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData AndAlso (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
                    rType.Append("Create Files / Write Data").Append(sep)
                End If

                '0x4-->Create Folders / Append Data
                If (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData AndAlso (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
                    rType.Append("Create Folders / Append Data").Append(sep)
                End If

                '0x100-->Write Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes Then
                    rType.Append("Write Attributes").Append(sep)
                End If

                '0x10-->Write Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Then
                    rType.Append("Write Extended Attributes").Append(sep)
                End If

                '0x40-->Delete Subfolders and Files
                If (mask And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    rType.Append("Delete Subfolders and Files").Append(sep)
                End If

                '0x10000-->Delete
                If (mask And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
                    rType.Append("Delete").Append(sep)
                End If

                '0x20000-->Read Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    rType.Append("Read Permissions").Append(sep)
                End If

                '0x40000-->Change Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
                    rType.Append("Change Permissions").Append(sep)
                End If

                '0x80000-->Take Ownership
                If (mask And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
                    rType.Append("Take Ownership").Append(sep)
                End If

            End If
            ' The builder can be empty here only when neither FullControl nor any specific right
            ' matched, for instance in a mask made only of generic bits.
            If String.IsNullOrEmpty(rType.ToString()) Then
                ' 268435456 equals the &H10000000 bit that MapGenericRightsToFileSystemRights
                ' treats as Generic All. Only a mask with that bit and nothing else matches;
                ' Generic All combined with another generic bit stays empty here.
                Dim iMask As Int64 = mask
                If iMask = 268435456 Then
                    rType.Append("Full Control").Append(sep)
                End If
            End If

            If (mask = CType(-1610612736, FileSystemRights)) Or -536805376 Then
                ' FileSystemRights is Int32-based, so widening to Int64 keeps the sign. A mask
                ' with its top bit set therefore compares equal to the negative literals below.
                Dim iMask As Int64 = mask
                If iMask = -1610612736 Then
                    ' Setting Length to 0 discards anything listed above before the replacement is
                    ' appended, so each of these two exact masks reports one name only.
                    rType.Length = 0
                    rType.Append("Read and ExecuteM").Append(sep)
                ElseIf iMask = -536805376 Then
                    rType.Length = 0
                    rType.Append("ModifyM").Append(sep)
                End If
            End If
            strRet = rType.ToString
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRightsSearch")
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Lists specific rights the same way as InterpretAccessMaskEffectiveRights. Only when that
    ''' yields nothing are the generic bits expanded by MapGenericRightsToFileSystemRights and then
    ''' listed by TranslateAccessMask, in the same "#"-terminated format. For example,
    ''' &amp;H80000000 alone expands to ReadData, ReadExtendedAttributes, ReadAttributes,
    ''' ReadPermissions and Synchronize, giving "List Folder / Read Data#Read Attributes#Read
    ''' Extended Attributes#Read Permissions#".
    ''' </summary>
    Private Function InterpretEffectiveRightsWithGeneric(ByVal mask As FileSystemRights) As String
        '0x20-->Traverse Folder / Execute File
        '0x1-->List Folder / Read Data
        '0x80-->Read Attributes
        '0x8-->Read Extended Attributes
        '0x2-->Create Files / Write Data
        '0x4-->Create Folders / Append Data
        '0x100-->Write Attributes
        '0x10-->Write Extended Attributes
        '0x40-->Delete Subfolders and Files
        '0x10000-->Delete
        '0x20000-->Read Permissions
        '0x40000-->Change Permissions
        '0x80000-->Take Ownership
        Dim strRet As String = String.Empty
        Dim rType As System.Text.StringBuilder
        rType = New StringBuilder
        Dim sep As String = "#"
        Try
            'Full Control
            If (mask And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl Then
                rType.Append("Full Control").Append(sep)
            Else

                '0x20-->Traverse Folder / Execute File
                If (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile AndAlso (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                    rType.Append("Traverse Folder / Execute File").Append(sep)
                End If

                '0x1-->List Folder / Read Data
                If (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData AndAlso (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
                    rType.Append("List Folder / Read Data").Append(sep)
                End If

                '0x80-->Read Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes Then
                    rType.Append("Read Attributes").Append(sep)
                End If

                '0x8-->Read Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Then
                    rType.Append("Read Extended Attributes").Append(sep)
                End If

                '0x2-->Create Files / Write Data
                If (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData AndAlso (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
                    rType.Append("Create Files / Write Data").Append(sep)
                End If

                '0x4-->Create Folders / Append Data
                If (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData AndAlso (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
                    rType.Append("Create Folders / Append Data").Append(sep)
                End If

                '0x100-->Write Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes Then
                    rType.Append("Write Attributes").Append(sep)
                End If

                '0x10-->Write Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Then
                    rType.Append("Write Extended Attributes").Append(sep)
                End If

                '0x40-->Delete Subfolders and Files
                If (mask And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    rType.Append("Delete Subfolders and Files").Append(sep)
                End If

                '0x10000-->Delete
                If (mask And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
                    rType.Append("Delete").Append(sep)
                End If

                '0x20000-->Read Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    rType.Append("Read Permissions").Append(sep)
                End If

                '0x40000-->Change Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
                    rType.Append("Change Permissions").Append(sep)
                End If

                '0x80000-->Take Ownership
                If (mask And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
                    rType.Append("Take Ownership").Append(sep)
                End If

            End If
            ' Because this fallback runs only on an empty result, a mask holding both specific and
            ' generic bits lists only the specific ones. A mask of Synchronize alone maps to 0 and
            ' still returns an empty string; Generic All alone maps to FullControl and returns
            ' "Full Control#".
            If String.IsNullOrEmpty(rType.ToString()) Then
                rType.Append(TranslateAccessMask(MapGenericRightsToFileSystemRights(mask)))
            End If
            strRet = rType.ToString()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRightsSearch")
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Produces the same "#"-terminated list of right names as InterpretAccessMaskEffectiveRights.
    ''' It is the second step of InterpretEffectiveRightsWithGeneric, after the generic bits have
    ''' been expanded. On an exception it returns whatever the builder already held, because the
    ''' Return sits outside the Try.
    ''' </summary>
    Private Function TranslateAccessMask(ByVal mask As FileSystemRights) As String
        '0x20-->Traverse Folder / Execute File
        '0x1-->List Folder / Read Data
        '0x80-->Read Attributes
        '0x8-->Read Extended Attributes
        '0x2-->Create Files / Write Data
        '0x4-->Create Folders / Append Data
        '0x100-->Write Attributes
        '0x10-->Write Extended Attributes
        '0x40-->Delete Subfolders and Files
        '0x10000-->Delete
        '0x20000-->Read Permissions
        '0x40000-->Change Permissions
        '0x80000-->Take Ownership
        Dim sbAccessMaskVal As StringBuilder = New StringBuilder
        Dim sep As String = "#"
        'Full Control
        Try
            If (mask And System.Security.AccessControl.FileSystemRights.FullControl) = System.Security.AccessControl.FileSystemRights.FullControl Then
                sbAccessMaskVal.Append("Full Control").Append(sep)
            Else

                '0x20-->Traverse Folder / Execute File
                If (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile AndAlso (mask And System.Security.AccessControl.FileSystemRights.ExecuteFile) = System.Security.AccessControl.FileSystemRights.ExecuteFile Then
                    sbAccessMaskVal.Append("Traverse Folder / Execute File").Append(sep)
                End If

                '0x1-->List Folder / Read Data
                If (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData AndAlso (mask And System.Security.AccessControl.FileSystemRights.ReadData) = System.Security.AccessControl.FileSystemRights.ReadData Then
                    sbAccessMaskVal.Append("List Folder / Read Data").Append(sep)
                End If

                '0x80-->Read Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadAttributes) = System.Security.AccessControl.FileSystemRights.ReadAttributes Then
                    sbAccessMaskVal.Append("Read Attributes").Append(sep)
                End If

                '0x8-->Read Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes) = System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes Then
                    sbAccessMaskVal.Append("Read Extended Attributes").Append(sep)
                End If

                '0x2-->Create Files / Write Data
                If (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData AndAlso (mask And System.Security.AccessControl.FileSystemRights.WriteData) = System.Security.AccessControl.FileSystemRights.WriteData Then
                    sbAccessMaskVal.Append("Create Files / Write Data").Append(sep)
                End If

                '0x4-->Create Folders / Append Data
                If (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData AndAlso (mask And System.Security.AccessControl.FileSystemRights.AppendData) = System.Security.AccessControl.FileSystemRights.AppendData Then
                    sbAccessMaskVal.Append("Create Folders / Append Data").Append(sep)
                End If

                '0x100-->Write Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteAttributes) = System.Security.AccessControl.FileSystemRights.WriteAttributes Then
                    sbAccessMaskVal.Append("Write Attributes").Append(sep)
                End If

                '0x10-->Write Extended Attributes
                If (mask And System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes) = System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes Then
                    sbAccessMaskVal.Append("Write Extended Attributes").Append(sep)
                End If

                '0x40-->Delete Subfolders and Files
                If (mask And System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles) = System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles Then
                    sbAccessMaskVal.Append("Delete Subfolders and Files").Append(sep)
                End If

                '0x10000-->Delete
                If (mask And System.Security.AccessControl.FileSystemRights.Delete) = System.Security.AccessControl.FileSystemRights.Delete Then
                    sbAccessMaskVal.Append("Delete").Append(sep)
                End If

                '0x20000-->Read Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ReadPermissions) = System.Security.AccessControl.FileSystemRights.ReadPermissions Then
                    sbAccessMaskVal.Append("Read Permissions").Append(sep)
                End If

                '0x40000-->Change Permissions
                If (mask And System.Security.AccessControl.FileSystemRights.ChangePermissions) = System.Security.AccessControl.FileSystemRights.ChangePermissions Then
                    sbAccessMaskVal.Append("Change Permissions").Append(sep)
                End If

                '0x80000-->Take Ownership
                If (mask And System.Security.AccessControl.FileSystemRights.TakeOwnership) = System.Security.AccessControl.FileSystemRights.TakeOwnership Then
                    sbAccessMaskVal.Append("Take Ownership").Append(sep)
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccessmask")
        End Try
        Return sbAccessMaskVal.ToString()
    End Function

    ''' <summary>
    ''' Expands the four generic bits into specific file-system rights and ORs the sets together.
    ''' For example, &amp;HC0000000 (Generic Read plus Generic Write) yields the union of the read
    ''' and write sets, with ReadPermissions and Synchronize set once. It is Shared, so it can be
    ''' called without an instance, and it has no error handling of its own.
    ''' </summary>
    Public Shared Function MapGenericRightsToFileSystemRights(ByVal OriginalRights As FileSystemRights) As FileSystemRights
        '   -	(FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize) -> Execute
        '   -	(FileSystemRights.ReadData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize) -> Read
        '   -	(FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize) -> Write
        '   -	FileSystemRights.FullControl -> Full Control

        Dim retVal As FileSystemRights = CType(0, FileSystemRights)

        'Generic Execute
        If (OriginalRights And CType(&H20000000, FileSystemRights)) <> 0 Then
            retVal = retVal Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
        End If

        'Generic Read
        If (OriginalRights And CType(&H80000000, FileSystemRights)) <> 0 Then
            retVal = retVal Or FileSystemRights.ReadData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
        End If

        'Generic Write
        If (OriginalRights And CType(&H40000000, FileSystemRights)) <> 0 Then
            retVal = retVal Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
        End If

        'Generic All
        If (OriginalRights And CType(&H10000000, FileSystemRights)) <> 0 Then
            ' Generic All maps straight to the FullControl composite, which already contains every
            ' set added above.
            retVal = retVal Or FileSystemRights.FullControl
        End If
        Return retVal
    End Function

#End Region

    ''' <summary>
    ''' Picks either GetMembershipForLocalGroups or GetUserMembershipFromDCgroups for an account,
    ''' appending to the ByRef strGroups. It returns that lookup's result, or False when cancelled,
    ''' when no branch calls a lookup, or after an exception.
    ''' </summary>
    Private Function CheckNestedGroupMembership(ByVal strUser As String, ByVal strDomain As String, ByRef strGroups As String) As Boolean
        'Functions Used-> GetMembershipForLocalGroups, GetUserMembershipFromDCgroups
        Dim bGroupMembership As Boolean = False
        Dim sServer As String
        Dim strLocalGroup As String
        sServer = String.Empty
        strLocalGroup = String.Empty
        Try
            'And in case of local server call our own code for nested group membership for local groups
            TranslateAccountSidWithoutType(strUser, AssignedServerName, sServer)
            TranslateAccountSidWithoutType(strDomain, AssignedServerName, strLocalGroup)
            ' The translated strDomain value is appended to strGroups before the cancellation
            ' check and before any lookup, with no separator added here.
            strGroups = strGroups + strLocalGroup
            ' _cancelRequested is read only once, here. When it is set, no lookup runs and False
            ' is returned.
            If _cancelRequested = False Then
                If Not IsGuestAccount(strUser) Then
                    ' When the assigned server is the domain controller, a non-guest user goes
                    ' straight to the domain-controller lookup. Otherwise IsLocalGroup decides
                    ' which lookup is used.
                    If AssignedServerName <> AssignedDomainController Then
                        If IsLocalGroup(strLocalGroup) = True Then
                            ' Backslashes become forward slashes only on the paths into
                            ' GetMembershipForLocalGroups; the domain-controller lookups receive
                            ' the names unchanged.
                            strLocalGroup = strLocalGroup.Replace("\", "/")
                            sServer = sServer.Replace("\", "/")
                            bGroupMembership = GetMembershipForLocalGroups(strLocalGroup, sServer, strGroups)
                        Else
                            ' If IslocalMachineuser accepts sServer, this branch makes no lookup
                            ' and the function returns False.
                            If Not IslocalMachineuser(sServer) Then
                                bGroupMembership = GetUserMembershipFromDCgroups(strLocalGroup, sServer, strGroups)
                            End If
                        End If
                    Else
                        bGroupMembership = GetUserMembershipFromDCgroups(strLocalGroup, sServer, strGroups)
                    End If
                Else
                    ' A guest account gets a lookup only when the server is not the domain
                    ' controller and IslocalMachineuser accepts strLocalGroup. Every other guest
                    ' case returns False.
                    If AssignedServerName <> AssignedDomainController Then
                        If IslocalMachineuser(strLocalGroup) Then
                            strLocalGroup = strLocalGroup.Replace("\", "/")
                            sServer = sServer.Replace("\", "/")
                            bGroupMembership = GetMembershipForLocalGroups(strLocalGroup, sServer, strGroups)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckNestedGroupMemberShip")
        Finally
        End Try

        Return bGroupMembership
    End Function

    ''' <summary>
    ''' Returns True when the array has no elements or every element is an empty string. VB string
    ''' comparison treats Nothing as "", so Nothing elements count as empty too. A Nothing array
    ''' throws on Length; the error is logged and, since that path has no Return, the function gives
    ''' False.
    ''' </summary>
    Private Function IsEmptyList(ByVal arrLst() As String) As Boolean
        Dim lstStrings As New List(Of String)
        Try
            Dim i As Int32
            For i = 0 To arrLst.Length - 1
                If arrLst(i) <> "" Then
                    lstStrings.Add(arrLst(i))
                End If
            Next
            If lstStrings.Count > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEmptyList")
        End Try
    End Function

End Class
