' Turns NTFS access masks into readable right names and an 'apply to' label, resolves account SIDs
' to names and SID-use labels, and empties a report table. CollectRights fills the shared
' _advancedPermissions list with every name whose bits are all set in a FileSystemRights value.
' FormatRightsList then passes a list through SeparateRight, which copies a name into the shared
' _basicPermissions list only when no broader name is already in _advancedPermissions, and joins
' the names that remain for display. CollectPermissionNames and MapBasicRights work on the same
' mask as a '#'-terminated string and touch no shared state. Each Catch block reports failure the
' same way: it clears IsErrorFreeStatus, records the message once in ErrorDescription and writes a
' log entry.
Imports System.Text
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.IO
Imports AppConstants
Imports NTFSManagerCommon.mGlob

Partial Public Class PermissionManager


#Region "Member Variables"

#End Region

#Region "Member Functions"

#Region "Private Functions"


#Region "Permission Details Functions"

    ''' <summary>
    ''' Reduces a list of right names to those not covered by a broader right and returns them
    ''' joined by _listSeparator plus a line break, with nothing after the last entry. Given the
    ''' list CollectRights returns for FileSystemRights.Modify, _advancedPermissions holds "Modify",
    ''' so every granular name is dropped and the result is just "Modify". _basicPermissions is only
    ''' appended to here and never cleared, so anything it already holds also appears in the output.
    ''' </summary>
    Private Function FormatRightsList(ByVal oList As List(Of String)) As String
        Dim sAllpermations As String = String.Empty
        Dim sRightsList As New StringBuilder
        Try
            ' Each name goes through SeparateRight, which appends to _basicPermissions as a side
            ' effect. Names it does not recognise are skipped without error.
            For Each arg As String In oList
                SeparateRight(arg)
            Next

            ' The separator and line break follow every entry except the last. Worked example: a
            ' mask with Read and ChangePermissions leaves "Read" and "Change Permissions", giving
            ' "Read", separator, newline, "Change Permissions".
            For i As Int32 = 0 To (_basicPermissions.Count - 1)
                If i <> (_basicPermissions.Count - 1) Then
                    sRightsList.Append(_basicPermissions(i).ToString()).Append(_listSeparator)
                    sRightsList.AppendLine()
                Else
                    sRightsList.Append(_basicPermissions(i).ToString())
                End If
            Next
            ' Assigned only after both loops finish, so an exception returns the empty string the
            ' method started with.
            sAllpermations = sRightsList.ToString
        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            ' Err.Description holds the caught exception's message. The Contains check keeps each
            ' distinct message in ErrorDescription only once, while WriteToLog still records every
            ' occurrence with its error number.
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseListandSeperateRights")
            '========================================================
        End Try

        Return sAllpermations
    End Function

    ''' <summary>
    ''' Copies one right name into _basicPermissions unless a broader name that implies it is
    ''' present in _advancedPermissions. Suppression depends only on the contents of
    ''' _advancedPermissions, not on what was already copied, so input order changes only the output
    ''' order. For example, "Read Attributes" is dropped when _advancedPermissions holds Full
    ''' Control, Modify, ReadAndExecute or Read, but kept when only Write is present.
    ''' </summary>
    Private Sub SeparateRight(ByVal rights As String)
        Dim join As String = String.Empty
        Try
            ' Matches the exact names CollectRights produces. Any other string falls through with
            ' no effect, and a name passed twice is added twice.
            Select Case rights
                ' Full Control is never suppressed, because nothing is broader.
                Case "Full Control"
                    _basicPermissions.Add("Full Control")
                    join = "Full Control"
                ' Modify yields only to Full Control.
                Case "Modify"
                    If Not _advancedPermissions.Contains("Full Control") Then
                        _basicPermissions.Add("Modify")
                        join = "Modify"
                    End If
                ' ReadAndExecute yields to Full Control or Modify but not to Read. A mask holding
                ' both keeps ReadAndExecute and drops Read.
                Case "ReadAndExecute"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify")) Then
                        _basicPermissions.Add("ReadAndExecute")
                        join = "ReadAndExecute"
                    End If
                ' Read is hidden by any of the three broader composites, including ReadAndExecute,
                ' which contains all of Read's bits.
                Case "Read"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute")) Then
                        _basicPermissions.Add("Read")
                        join = "Read"
                    End If
                ' Write yields only to Full Control and Modify. The four granular write names
                ' below are in turn hidden by Write.
                Case "Write"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify")) Then
                        _basicPermissions.Add("Write")
                        join = "Write"
                    End If
                ' Traverse is hidden by ReadAndExecute but not by Read, because Read's bits do not
                ' include the execute bit.
                Case "Traverse Folder / Execute File"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute")) Then
                        _basicPermissions.Add("Traverse Folder / Execute File")
                        join = "Traverse Folder / Execute File"
                    End If
                ' The granular read names and Read Permissions all use the same four-way test, so
                ' any read-level composite hides them.
                Case "List Folder / Read Data"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute") Or _
                            _advancedPermissions.Contains("Read")) Then
                        _basicPermissions.Add("List Folder / Read Data")
                        join = "List Folder / Read Data"
                    End If
                Case "Read Attributes"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute") Or _
                            _advancedPermissions.Contains("Read")) Then
                        _basicPermissions.Add("Read Attributes")
                        join = "Read Attributes"
                    End If
                Case "Read Extended Attributes"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute") Or _
                            _advancedPermissions.Contains("Read")) Then
                        _basicPermissions.Add("Read Extended Attributes")
                        join = "Read Extended Attributes"
                    End If
                ' The granular write names are hidden by Write, Modify or Full Control, but never
                ' by a read composite.
                Case "Create Files / Write Data"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("Write")) Then
                        _basicPermissions.Add("Create Files / Write Data")
                        join = "Create Files / Write Data"
                    End If
                Case "Create Folders / Append Data"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("Write")) Then
                        _basicPermissions.Add("Create Folders / Append Data")
                        join = "Create Folders / Append Data"
                    End If
                Case "Write Attributes"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("Write")) Then
                        _basicPermissions.Add("Write Attributes")
                        join = "Write Attributes"
                    End If
                Case "Write Extended Attributes"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("Write")) Then
                        _basicPermissions.Add("Write Extended Attributes")
                        join = "Write Extended Attributes"
                    End If
                ' Delete Subfolders and Files, Change Permissions and Take Ownership are hidden
                ' only by Full Control, since Modify's bits do not include them.
                Case "Delete Subfolders and Files"
                    If Not _advancedPermissions.Contains("Full Control") Then
                        _basicPermissions.Add("Delete Subfolders and Files")
                        join = "Delete Subfolders and Files"
                    End If
                ' Plain Delete is part of Modify, so Modify hides it too.
                Case "Delete"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify")) Then
                        _basicPermissions.Add("Delete")
                        join = "Delete"
                    End If
                Case "Read Permissions"
                    If Not (_advancedPermissions.Contains("Full Control") Or _
                            _advancedPermissions.Contains("Modify") Or _
                            _advancedPermissions.Contains("ReadAndExecute") Or _
                            _advancedPermissions.Contains("Read")) Then
                        _basicPermissions.Add("Read Permissions")
                        join = "Read Permissions"
                    End If
                Case "Change Permissions"
                    If Not _advancedPermissions.Contains("Full Control") Then
                        _basicPermissions.Add("Change Permissions")
                        join = "Change Permissions"
                    End If
                Case "Take Ownership"
                    If Not _advancedPermissions.Contains("Full Control") Then
                        _basicPermissions.Add("Take Ownership")
                        join = "Take Ownership"
                    End If
            End Select
        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateallRights")
            '========================================================
        End Try
    End Sub
    ''' <summary>
    ''' Adds to the shared _advancedPermissions list a name for every FileSystemRights value,
    ''' composite or single, whose bits are all set in oRights. It returns that same list instance.
    ''' The list is not cleared first, so a second call adds its names after those of the first,
    ''' duplicates included. Example: FileSystemRights.ReadAndExecute adds Read, ReadAndExecute,
    ''' Traverse Folder / Execute File, List Folder / Read Data, Read Attributes, Read Extended
    ''' Attributes and Read Permissions.
    ''' </summary>
    Private Function CollectRights(ByVal oRights As FileSystemRights) As List(Of String)
        ' A composite is added only when every one of its bits is present. If one bit is missing
        ' the composite is left out, while its granular names still appear.
        If (oRights And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            _advancedPermissions.Add("Full Control")
        End If
        If (oRights And FileSystemRights.Modify) = FileSystemRights.Modify Then
            _advancedPermissions.Add("Modify")
        End If
        ' Composite tests overlap. A ReadAndExecute mask also passes the Read test, and a Modify
        ' mask passes Read, ReadAndExecute and Write. SeparateRight exists to filter out these
        ' overlapping names.
        If (oRights And FileSystemRights.Read) = FileSystemRights.Read Then
            _advancedPermissions.Add("Read")
        End If
        If (oRights And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            _advancedPermissions.Add("ReadAndExecute")
        End If
        If (oRights And FileSystemRights.Write) = FileSystemRights.Write Then
            _advancedPermissions.Add("Write")
        End If
        ' The repeated inner test has the same condition as the outer one, so it adds nothing
        ' beyond a single check.
        If (oRights And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
            If (oRights And System.Security.AccessControl.FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                _advancedPermissions.Add("Traverse Folder / Execute File")
            End If
        End If
        If (oRights And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
            If (oRights And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                _advancedPermissions.Add("List Folder / Read Data")
            End If
        End If
        If (oRights And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
            _advancedPermissions.Add("Read Attributes")
        End If
        If (oRights And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
            _advancedPermissions.Add("Read Extended Attributes")
        End If
        If (oRights And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
            If (oRights And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                _advancedPermissions.Add("Create Files / Write Data")
            End If
        End If
        If (oRights And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
            If (oRights And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                _advancedPermissions.Add("Create Folders / Append Data")
            End If
        End If
        If (oRights And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
            _advancedPermissions.Add("Write Attributes")
        End If
        If (oRights And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
            _advancedPermissions.Add("Write Extended Attributes")
        End If
        If (oRights And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
            _advancedPermissions.Add("Delete Subfolders and Files")
        End If
        If (oRights And FileSystemRights.Delete) = FileSystemRights.Delete Then
            _advancedPermissions.Add("Delete")
        End If
        If (oRights And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
            _advancedPermissions.Add("Read Permissions")
        End If
        If (oRights And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
            _advancedPermissions.Add("Change Permissions")
        End If
        If (oRights And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
            _advancedPermissions.Add("Take Ownership")
        End If

        ' These three tests compare the whole value for equality instead of masking it. They fire
        ' only when oRights is exactly one of these numbers with no other bits, and each maps that
        ' number to the composite name shown.
        If oRights = CType(&H10000000, FileSystemRights) Then
            _advancedPermissions.Add("Full Control")
        End If
        If oRights = CType(&HE0010000, FileSystemRights) Then
            _advancedPermissions.Add("Modify")
        End If
        If oRights = CType(&HA0000000, FileSystemRights) Then
            _advancedPermissions.Add("ReadAndExecute")
        End If

        ' Returns the field itself, so whatever the caller does to the list shows in
        ' _advancedPermissions and in later SeparateRight checks.
        Return _advancedPermissions
    End Function

    ''' <summary>
    ''' Returns the '#'-terminated name list that the first CollectPermissionNames call builds for
    ''' oRights. If an exception is thrown before that assignment, the result stays empty.
    ''' </summary>
    Private Function GetAllRights(ByVal oRights As FileSystemRights) As String
        Dim sAllPermissions As String = String.Empty
        Dim sBasicPermissions As String = String.Empty
        Dim sSuperPermissions As String = String.Empty
        Try
            ' Example: FileSystemRights.Delete Or FileSystemRights.ReadPermissions gives
            ' "Delete#Read Permissions#".
            sAllPermissions = CollectPermissionNames(oRights)
            sSuperPermissions = MapBasicRights(sAllPermissions)
            sBasicPermissions = CollectPermissionNames(oRights)
        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetAllRights")
            '========================================================
        End Try

        Return sAllPermissions
    End Function
    ''' <summary>
    ''' Compares a '#'-terminated name string from CollectPermissionNames against fixed whole-string
    ''' patterns. On a match it returns that label followed by '#'; otherwise it returns an empty
    ''' string. A string with any extra name, a missing name or a different order matches nothing.
    ''' Because the patterns differ from one another, at most one branch fires.
    ''' </summary>
    Private Function MapBasicRights(ByVal sAllPermissions As String) As String
        Dim sRightsList As New StringBuilder
        Dim sSuperPermissions As String = String.Empty
        Dim sSeperator As String = "#"
        Try
            'Read Rights
            If String.Equals(sAllPermissions, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                sSuperPermissions = "Read"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If
            'Write Rights
            If String.Equals(sAllPermissions, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) Then
                sSuperPermissions = "Write"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If
            'Read and Write rights
            If String.Equals(sAllPermissions, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") Then
                sSuperPermissions = "Read and Write"
                ' This branch writes two entries, "Read#Write#", instead of its combined label.
                sRightsList.Append("Read").Append(sSeperator).Append("Write").Append(sSeperator)
            End If
            'Read , Write and Execute
            If String.Equals(sAllPermissions, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                ' The label contains a comma but is still written as one '#'-terminated entry.
                sSuperPermissions = "Read,Write and Execute"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If
            'ListFolder
            If String.Equals(sAllPermissions, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                sSuperPermissions = "Read and Execute (List Folder Contents)"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If
            'Modify
            If String.Equals(sAllPermissions, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                sSuperPermissions = "Modify"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If
            'Full Control
            If String.Equals(sAllPermissions, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") Then
                sSuperPermissions = "Full Control"
                sRightsList.Append(sSuperPermissions).Append(sSeperator)
            End If

        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateBasicrights")
            '========================================================
        End Try

        ' Empty when no pattern matched.
        Return sRightsList.ToString()
    End Function
    ''' <summary>
    ''' Builds the same names CollectRights would add, in the same order, as one string with '#'
    ''' after every name. It uses only locals, so it leaves _advancedPermissions untouched and gives
    ''' the same result on repeated calls. A zero mask yields an empty string. For
    ''' FileSystemRights.ReadAndExecute the result is "Read#ReadAndExecute#Traverse Folder / Execute
    ''' File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#".
    ''' </summary>
    Private Function CollectPermissionNames(ByVal oRights As FileSystemRights) As String
        Dim sAllPermissions As String = String.Empty
        Dim sRightsList As New StringBuilder
        Dim sSeperator As String = "#"
        Try
            ' Composite names are written before the granular ones whenever all of their bits are
            ' set.
            If (oRights And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                sRightsList.Append("Full Control").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.Modify) = FileSystemRights.Modify Then
                sRightsList.Append("Modify").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.Read) = FileSystemRights.Read Then
                sRightsList.Append("Read").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                sRightsList.Append("ReadAndExecute").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.Write) = FileSystemRights.Write Then
                sRightsList.Append("Write").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                If (oRights And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    sRightsList.Append("Traverse Folder / Execute File").Append(sSeperator)
                End If
            End If
            If (oRights And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (oRights And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    sRightsList.Append("List Folder / Read Data").Append(sSeperator)
                End If
            End If
            If (oRights And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                sRightsList.Append("Read Attributes").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                sRightsList.Append("Read Extended Attributes").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (oRights And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    sRightsList.Append("Create Files / Write Data").Append(sSeperator)
                End If
            End If
            If (oRights And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (oRights And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    sRightsList.Append("Create Folders / Append Data").Append(sSeperator)
                End If
            End If
            If (oRights And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                sRightsList.Append("Write Attributes").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                sRightsList.Append("Write Extended Attributes").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                sRightsList.Append("Delete Subfolders and Files").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.Delete) = FileSystemRights.Delete Then
                sRightsList.Append("Delete").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                sRightsList.Append("Read Permissions").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                sRightsList.Append("Change Permissions").Append(sSeperator)
            End If
            If (oRights And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                sRightsList.Append("Take Ownership").Append(sSeperator)
            End If

            ' As in CollectRights, these exact-equality tests fire only for a value that is
            ' exactly one of these three numbers. They add the composite name after any names the
            ' mask tests above produced.
            If oRights = CType(&H10000000, FileSystemRights) Then
                sRightsList.Append("Full Control").Append(sSeperator)
            End If
            If oRights = CType(&HE0010000, FileSystemRights) Then
                sRightsList.Append("Modify").Append(sSeperator)
            End If
            If oRights = CType(&HA0000000, FileSystemRights) Then
                sRightsList.Append("ReadAndExecute").Append(sSeperator)
            End If
            ' Assigned only after all tests have run, so an exception leaves the result empty.
            sAllPermissions = sRightsList.ToString()


        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "collectallpermissions")
            '========================================================
        End Try
        Return sAllPermissions
    End Function

    ''' <summary>
    ''' Turns a pair of numeric flags into the scope label for an access rule. Select Case True
    ''' tests the cases top to bottom and the first true one wins. From the labels: iFlag 1 means
    ''' subfolders, 2 means files and 3 means both, while PFlag 0 or 1 keeps "This folder" and 2 or
    ''' 3 drops it. Example: iFlag 3 with PFlag 2 gives "Subfolders and files only".
    ''' </summary>
    Public Function GetApplyTo(ByVal iFlag As Short, ByVal PFlag As Short, ByVal path As String) As String
        Dim sReturn As String = String.Empty
        Select Case True
            ' With both flags zero the label depends on the disk. An existing directory gives the
            ' folder text; a file, or a path that does not exist, gives "This file only".
            Case (iFlag = 0 And PFlag = 0)
                If Directory.Exists(path) Then
                    sReturn = "This folder only"
                Else
                    sReturn = "This file only"
                End If
            Case (iFlag = 3 And PFlag = 0), (iFlag = 3 And PFlag = 1)
                sReturn = "This folder, subfolders and files"
            Case (iFlag = 1 And PFlag = 0), (iFlag = 1 And PFlag = 1)
                sReturn = "This folder and subfolders"
            Case (iFlag = 2 And PFlag = 0), (iFlag = 2 And PFlag = 1)
                sReturn = "This folder and files"

            ' The same iFlag values as above, but PFlag 2 or 3 produces the "only" labels, which
            ' leave out the folder itself.
            Case (iFlag = 3 And PFlag = 2), (iFlag = 3 And PFlag = 3)
                sReturn = "Subfolders and files only"
            Case (iFlag = 1 And PFlag = 2), (iFlag = 1 And PFlag = 3)
                sReturn = "Subfolders only"
            Case (iFlag = 2 And PFlag = 2), (iFlag = 2 And PFlag = 3)
                sReturn = "Files only"

        End Select
        ' Empty for any combination not listed, such as iFlag 0 with PFlag 1, or any PFlag above
        ' 3.
        Return sReturn
    End Function

#End Region


#Region "Account and SID Functions"

    ''' <summary>
    ''' Resolves a SID to a "domain\account" name and a SID-use label by calling LookupAccountSid
    ''' against systemName. It returns True when the second lookup call gives a nonzero result.
    ''' accountName and sidtype are ByRef outputs. accountName is reset to empty first, so a failure
    ''' before the name is built leaves it empty and the function returns its default False.
    ''' </summary>
    Private Function TranslateAccountSid(ByVal sid As SecurityIdentifier, ByVal systemName As String, ByRef accountName As String, ByRef sidtype As String) As Boolean

        Dim lngUse As Long
        ' New Byte(100) creates 101 bytes, indices 0 to 100, and GetBinaryForm writes the SID's
        ' binary form from offset 0.
        Dim strSid As Byte() = New Byte(100) {}
        Dim cbDomainName As Integer
        Dim iAccountSize As Long
        Dim sLookupName As String = ""
        iAccountSize = 0

        Dim ReferencedDomainName, sAccountName As String
        sAccountName = String.Empty
        ReferencedDomainName = String.Empty

        Dim cbAccountname As Integer = 0
        cbDomainName = 0

        Try
            accountName = ""
            sid.GetBinaryForm(strSid, 0)
            ' The first call passes empty strings and zero lengths, and the sizes it leaves in
            ' cbAccountname and cbDomainName drive the buffer allocation below. Its return value
            ' is overwritten by the second call.
            iAccountSize = LookupAccountSid(systemName, strSid, sAccountName, cbAccountname, ReferencedDomainName, cbDomainName, lngUse)
            ' Both buffers are filled with spaces, one character longer than the reported sizes,
            ' before the second call writes into them.
            sAccountName = StrDup(cbAccountname + 1, " ")
            ReferencedDomainName = StrDup(cbDomainName + 1, " ")
            iAccountSize = LookupAccountSid(systemName, strSid, sAccountName, cbAccountname, ReferencedDomainName, cbDomainName, lngUse)
            ' Substring keeps only the counted characters and drops the space padding. When the
            ' domain length is 0, the string starts with a backslash, such as "\name".
            sLookupName = ReferencedDomainName.Substring(0, cbDomainName) + "\" + sAccountName.Substring(0, cbAccountname)

            ' Replace removes every backslash, not only the leading one, and Trim then strips
            ' spaces, so "\name" becomes "name".
            If sLookupName.StartsWith("\") Then
                sLookupName = Trim(sLookupName.Replace("\", ""))
            End If
            ' When both lengths are 0 the string is just "\", which the step above turns into an
            ' empty string, so it is reported as "UnKnown Account".
            If String.IsNullOrEmpty(sLookupName) Then
                accountName = "UnKnown Account"
            Else
                accountName = sLookupName
            End If
            ' The use code returned through lngUse becomes the sidtype label.
            GetSidUsage(lngUse, sidtype)
            TranslateAccountSid = (iAccountSize <> 0)

        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TranslateAccountSid")
            '========================================================
            sLookupName = ""
        Finally
            sAccountName = Nothing
            ReferencedDomainName = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a numeric SID use code from 1 to 8 onto a label written to SidType. Any other value,
    ''' including 0, leaves SidType empty.
    ''' </summary>
    Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
        Try
            ' SidType is cleared before the Select, so the caller never keeps a stale label.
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
        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetSidUsage")
            '========================================================
        End Try
    End Sub

#End Region


#Region "GUI Functions"

    ''' <summary>
    ''' Deletes every row of tblManagerCAPReports in whichever back end is configured. With the MDB
    ''' option it opens the local PermissionManager.dat file found through CurrentPath; otherwise it
    ''' opens a named connection built from this computer's name.
    ''' </summary>
    Private Sub ClearCapReports()
        Dim bEnable As Boolean = False
        Dim oConnection As Object = Nothing
        Dim sSqlCommand As String = String.Empty
        Dim sCAPTableName As String
        Try
            ' The statement has no WHERE clause, so the whole table is emptied.
            sSqlCommand = "Delete from [tblManagerCAPReports]"
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                sCAPTableName = "PermissionManager.dat"
                bEnable = DataAccessHelpers.OpenConnection(oConnection, CurrentPath(sCAPTableName, True))
                ' The inner Try/Finally closes the connection even when Execute throws. The
                ' exception then reaches the outer Catch and is logged.
                Try
                    ' oConnection is declared As Object, so Execute is bound at run time, and an
                    ' object without that method fails only when this line runs.
                    oConnection.Execute(sSqlCommand)
                Finally
                    DataAccessHelpers.CloseConnection(oConnection)
                End Try
            Else
                ' The connection name joins a fixed prefix with the local machine name. A computer
                ' called HOST01 gives "NTFSSecurityManager-HOST01".
                bEnable = DataAccessHelpers.OpenDBConnectionEx(oConnection, "NTFSSecurityManager-" & My.Computer.Name)
                Try
                    oConnection.Execute(sSqlCommand)
                Finally
                    DataAccessHelpers.CloseDBConnectionEx(oConnection)
                End Try
            End If
        Catch Excp As Exception
            '==== Add Error Message to List of Previous Error =======
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ZapCAPDataTable")
            '========================================================
        End Try
    End Sub

#End Region
#End Region
#End Region

End Class
