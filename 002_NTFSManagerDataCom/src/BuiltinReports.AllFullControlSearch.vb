' Scans the permission strings gathered for each SID on a folder or file and records matches as
' report rows, either one row per matched permission or one compacted row per item. The search
' functions look up dictionary entries keyed by the SID plus an allow or deny suffix, split the
' "#"-separated values and hand each hit to StoreSearchBasicPermissions. StoreCompactedPermissions
' instead joins several permission lists into multi-line text columns and writes them to an MDB
' file or to SQL Server, depending on ADConnectionManager.BackEndDatabase. Class-level state read
' here includes InheritanceMode, ExactPermissions, ReportName, AdvancedPermissions and
' _secondTableName, so these must be set before any of these methods run. Each method wraps its
' work in a Try block and logs failures through WriteToLog rather than throwing.
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports System.IO.FileStream
Imports AppConstants

Partial Public Class BuiltinReports

#Region "Security Report Built-in(Forigner group)"

    ''************
    ''Search for basic permission entries an advanced permission
    ''which matches Full control and their inheritance flag Empty true or checked
    ''
    ''if found, report it.

    Public Function SearchAllItemsForAllFullControlPermissions1(ByRef HoldingBasicPermssions As Dictionary(Of String, String), _
                        ByRef HoldingAdvancedPermissions As Dictionary(Of String, String), _
                        ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                        ByVal InheritanceType As String, _
                        ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, _
                        ByVal ObjectType As String, _
                        ByVal IsBasic As Boolean) As Boolean

        ' Reports FullControl entries for one SID on one item. For the chosen access type it
        ' checks up to four dictionary entries: the basic and advanced values under the plain key,
        ' then both under the NI key. It calls StoreSearchBasicPermissions once for each entry
        ' that contains FullControl.
        Dim AdvancedPermStringList As New List(Of String)
        Dim BasicPermStringList As New List(Of String)
        Dim result As Boolean

        Dim SplitHoldingAdvancedPermission() As String
        Dim Permission As String = String.Empty

        ' Stored values are permission names joined by "#". RemoveEmptyEntries drops the blanks
        ' that leading, trailing or doubled separators would leave. For example,
        ' "Read#FullControl#" splits to Read and FullControl, and the second of these matches
        ' below.
        Dim Delimiters() As String = New String() {"#"}

        Dim SplitBasic() As String

        ' Exactly one of these three flags becomes True for InheritanceMode 0, 1 or 2. Any other
        ' mode value leaves all three False, and no row is stored.
        Dim IsChildRow As Boolean = False
        Dim IsChildFolder As Boolean = False
        Dim isClearInheritFlg As Boolean = False

        Try


            ' Mode 0 admits both the plain-key checks and the NI-key checks below. Mode 1 admits
            ' only the plain-key checks, which are reported with YES. Mode 2 admits only the
            ' NI-key checks, which are reported with NO.
            If InheritanceMode = 0 Then
                IsChildRow = True

            ElseIf InheritanceMode = 1 Then
                IsChildFolder = True

            ElseIf InheritanceMode = 2 Then
                isClearInheritFlg = True
            End If


            ' Only ALLOW_ONLY and DENY_ONLY are handled; any other InheritanceType falls through
            ' the Select and nothing is stored.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' ContainsKey guards TryGetValue, so Permission is always overwritten with the
                    ' stored value before it is split. If that stored value is Nothing, Split
                    ' throws and the Catch below logs it, and every remaining check for this call
                    ' is skipped.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & ALLOW, Permission)
                        SplitBasic = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each basic As String In SplitBasic
                            ' The comparison is exact and case-sensitive, so only an entry spelled
                            ' FullControl matches. Exit For stops at the first hit, so each
                            ' dictionary entry yields at most one stored row even if the name
                            ' repeats.
                            If basic = "FullControl" AndAlso (IsChildRow Or IsChildFolder) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basic, strCurrentSID, ALLOW_ONLY, YES, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    Permission = String.Empty
                    ' The advanced dictionary is checked independently of the basic one. A SID
                    ' whose basic and advanced values both contain FullControl therefore produces
                    ' two stored rows.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & ALLOW, Permission)
                        SplitHoldingAdvancedPermission = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each advance As String In SplitHoldingAdvancedPermission
                            If advance = "FullControl" AndAlso (IsChildRow Or IsChildFolder) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advance, strCurrentSID, ALLOW_ONLY, YES, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    SplitBasic = Nothing
                    SplitHoldingAdvancedPermission = Nothing
                    ' Keys ending in $AllowNI form the second group. Matches here are stored with
                    ' NO instead of YES, and they are gated by mode 0 or 2 rather than mode 0 or
                    ' 1.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", Permission)
                        SplitBasic = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each basic As String In SplitBasic
                            If basic = "FullControl" AndAlso (IsChildRow Or isClearInheritFlg) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basic, strCurrentSID, ALLOW_ONLY, NO, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    Permission = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", Permission)
                        SplitHoldingAdvancedPermission = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each advance As String In SplitHoldingAdvancedPermission
                            If advance = "FullControl" AndAlso (IsChildRow Or isClearInheritFlg) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advance, strCurrentSID, ALLOW_ONLY, NO, ObjectType)
                                Exit For
                            End If
                        Next
                    End If

                ' Mirrors the allow branch using the DENY suffix and $DenyNI keys, and passes
                ' DENY_ONLY so stored rows carry the deny access type.
                Case DENY_ONLY
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & DENY) Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & DENY, Permission)
                        SplitBasic = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each basic As String In SplitBasic
                            If basic = "FullControl" AndAlso (IsChildRow Or IsChildFolder) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basic, strCurrentSID, DENY_ONLY, YES, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    Permission = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & DENY, Permission)
                        SplitHoldingAdvancedPermission = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each advance As String In SplitHoldingAdvancedPermission
                            If advance = "FullControl" AndAlso (IsChildRow Or IsChildFolder) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advance, strCurrentSID, DENY_ONLY, YES, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    SplitBasic = Nothing
                    SplitHoldingAdvancedPermission = Nothing
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", Permission)
                        SplitBasic = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each basic As String In SplitBasic
                            If basic = "FullControl" AndAlso (IsChildRow Or isClearInheritFlg) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, basic, strCurrentSID, DENY_ONLY, NO, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
                    Permission = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", Permission)
                        SplitHoldingAdvancedPermission = Permission.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)
                        For Each advance As String In SplitHoldingAdvancedPermission
                            If advance = "FullControl" AndAlso (IsChildRow Or isClearInheritFlg) Then
                                Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, advance, strCurrentSID, DENY_ONLY, NO, ObjectType)
                                Exit For
                            End If
                        Next
                    End If
            End Select
        Catch ex As Exception
            ' Visual Basic fills the Err object from the caught exception, so its number and
            ' message are what gets logged. The entry uses the method name without the trailing 1,
            ' so search the log under that name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllFullControlPermissions")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Writes one compacted row for a SID on an item, holding several permission lists as
    ''' multi-line text. Nothing is written when all six lists are empty. Which list goes to which
    ''' column depends on strInheritKey and blnBasic, as traced below.
    ''' </summary>
    Private Sub StoreCompactedPermissions(ByVal strUserName As String, ByRef strShareName As String, ByRef strShareFolderName As String, ByRef strFolderPath As String, _
                            ByVal strServerName As String, ByVal MatchedPermissions As List(Of String), ByVal AdditionalPermissions As List(Of String), _
                            ByVal InheritedPermissions As List(Of String), ByVal NotInheritedPermissions As List(Of String), _
                            ByVal strSID As String, ByVal strAccessType As String, ByVal strInherited As String, ByVal strObjectType As String, _
                            ByVal strInheritKey As String, ByVal InheritedExtraPermissions As List(Of String), _
                            ByVal NotInheritedExtraPermissions As List(Of String), ByVal blnBasic As Boolean)

        ' blnOpen and blnOpenRS track what is currently open so that the Catch block closes only
        ' those. Both are reset after each normal close so nothing is closed twice.
        Dim blnOpen As Boolean
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim blnOpenRS As Boolean
        Dim blnStored As Boolean = False
        Dim q As String = String.Empty
        Dim SharePath As String = String.Empty

        blnOpen = False
        blnOpenRS = False

        Dim sbAdditional As New StringBuilder
        Dim sbMatched As New StringBuilder
        Dim sbInherited As New StringBuilder
        Dim sbNotInherited As New StringBuilder
        Dim sbInheritedExtra As New StringBuilder
        Dim sbNotInheritedExtra As New StringBuilder

        Try
            ' When ExactPermissions is set, AdditionalPermissions is ignored and the Additional
            ' text stays an empty string.
            If Not ExactPermissions Then
                ' Both branches append the same way: every entry, including the last, is followed
                ' by CRLF. For example, Read and Write become "Read", CRLF, "Write", CRLF, ending
                ' in a line break.
                For Each perm As String In AdditionalPermissions
                    If Not String.IsNullOrEmpty(sbAdditional.ToString()) Then
                        sbAdditional.Append(perm).Append(vbCrLf)
                    Else
                        sbAdditional.Append(perm).Append(vbCrLf)
                    End If
                Next
            End If

            ' The same joining is repeated for each of the remaining lists; an empty list yields
            ' an empty string.
            For Each perm As String In MatchedPermissions
                If Not String.IsNullOrEmpty(sbMatched.ToString()) Then
                    sbMatched.Append(perm).Append(vbCrLf)
                Else
                    sbMatched.Append(perm).Append(vbCrLf)
                End If
            Next

            For Each perm As String In InheritedPermissions
                If Not String.IsNullOrEmpty(sbInherited.ToString()) Then
                    sbInherited.Append(perm).Append(vbCrLf)
                Else
                    sbInherited.Append(perm).Append(vbCrLf)
                End If
            Next

            For Each perm As String In InheritedExtraPermissions
                If Not String.IsNullOrEmpty(sbInheritedExtra.ToString()) Then
                    sbInheritedExtra.Append(perm).Append(vbCrLf)
                Else
                    sbInheritedExtra.Append(perm).Append(vbCrLf)
                End If
            Next

            For Each perm As String In NotInheritedPermissions
                If Not String.IsNullOrEmpty(sbNotInherited.ToString()) Then
                    sbNotInherited.Append(perm).Append(vbCrLf)
                Else
                    sbNotInherited.Append(perm).Append(vbCrLf)
                End If
            Next

            For Each perm As String In NotInheritedExtraPermissions
                If Not String.IsNullOrEmpty(sbNotInheritedExtra.ToString()) Then
                    sbNotInheritedExtra.Append(perm).Append(vbCrLf)
                Else
                    sbNotInheritedExtra.Append(perm).Append(vbCrLf)
                End If
            Next

            ' Mixing Or and OrElse does not change the outcome: the row is written when any of the
            ' six lists has at least one entry.
            If (MatchedPermissions.Count > 0 OrElse AdditionalPermissions.Count > 0 OrElse InheritedPermissions.Count > 0 OrElse NotInheritedPermissions.Count > 0) _
                    Or NotInheritedExtraPermissions.Count > 0 OrElse InheritedExtraPermissions.Count > 0 Then

                ' Only the MDB and SQL backends are handled. For any other BackEndDatabase value,
                ' the text built above is discarded.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' The MDB file is opened afresh for every row and closed again below, so each
                    ' call pays for a full connection open.
                    blnOpen = DataAccessHelpers.OpenConnection(adoCon, CurrentPath("PowerSearch.dat"))
                    ' Only the MDB branch converts the folder path with GetSharePathForStoring;
                    ' the SQL branch passes strFolderPath unchanged.
                    Call GetSharePathForStoring(strFolderPath, SharePath)
                    If blnOpen Then
                        ' The condition 1=2 matches no rows. The recordset therefore carries only
                        ' the table's columns and serves as the target for AddNew.
                        q = "SELECT * FROM  " & _secondTableName & " Where 1=2"
                        blnOpenRS = DataAccessHelpers.OpenRecordSet(adoRs, q, adoCon, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer)
                        If blnOpenRS Then

                            adoRs.AddNew()

                            ' ReportName is class-level state that tags the row with the running
                            ' report.
                            adoRs("TaskName") = ReportName
                            adoRs("Host Name") = strServerName
                            adoRs("SecShareName") = strShareName
                            adoRs("SecFolder/FileName") = strShareFolderName
                            adoRs("SecFolder/FilePath") = SharePath
                            adoRs("User/Group Name") = strUserName

                            ' The key comparison ignores case. With key NOTINHERITED and blnBasic
                            ' False, Permissions gets the not-inherited text and Extra Permissions
                            ' gets the not-inherited extra text. When blnBasic is True, the key
                            ' makes no difference: Permissions and Additional Permissions get the
                            ' matched and additional text.
                            If String.Equals(strInheritKey, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) Then
                                If Not blnBasic Then
                                    adoRs("Permissions") = sbNotInherited.ToString()
                                    adoRs("Extra Permissions") = sbNotInheritedExtra.ToString()
                                Else
                                    adoRs("Permissions") = sbMatched.ToString()
                                    adoRs("Additional Permissions") = sbAdditional.ToString()
                                End If
                            ElseIf Not blnBasic Then
                                adoRs("Permissions") = sbInherited.ToString()
                                adoRs("Extra Permissions") = sbInheritedExtra.ToString()
                            Else
                                adoRs("Permissions") = sbMatched.ToString()
                                adoRs("Additional Permissions") = sbAdditional.ToString()
                            End If

                            ' For non-basic rows, the matched and additional text goes into the
                            ' Special columns, because the main columns already hold the inherited
                            ' or not-inherited text.
                            If Not blnBasic Then
                                adoRs("Special Permissions") = sbMatched.ToString()
                                adoRs("Special Extra Permissions") = sbAdditional.ToString()
                            End If

                            adoRs("SID") = strSID
                            adoRs("Access Control Type") = strAccessType
                            adoRs("Inherited") = strInherited
                            adoRs("Object Type") = strObjectType

                            ' A nonzero Err number cancels the pending new row and logs it instead
                            ' of committing it. Otherwise Update writes the row.
                            If Err.Number <> 0 Then
                                blnStored = False
                                adoRs.CancelUpdate()
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions-Storedata")
                            Else
                                adoRs.Update()
                                blnStored = True
                            End If
                        End If
                        ' Close This Recordset
                        Dim DeleteFile As Boolean = True
                        ' This close runs whenever the connection opened, even if opening the
                        ' recordset failed.
                        DataAccessHelpers.CloseRecordset(adoRs, DeleteFile)
                        blnOpenRS = False
                    End If

                    DataAccessHelpers.CloseConnection(adoCon)
                    blnOpen = False

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' The SQL path builds statements instead of using a recordset.
                    ' CreateFolderSearchBulkInsertQuery adds them to QueryList, and they are sent
                    ' together as one batch.
                    Dim QueryList As New List(Of String)
                    Dim strPermissions As String = String.Empty
                    Dim strExtraPermissions As String = String.Empty

                    ' Unlike the MDB path, this choice ignores blnBasic. The matched text, the
                    ' additional text and blnBasic are passed separately for the query builder to
                    ' use.
                    If String.Equals(strInheritKey, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) Then
                        strPermissions = sbNotInherited.ToString()
                        strExtraPermissions = sbNotInheritedExtra.ToString()
                    Else
                        strPermissions = sbInherited.ToString()
                        strExtraPermissions = sbInheritedExtra.ToString()
                    End If

                    Call CreateFolderSearchBulkInsertQuery(_secondTableName, strServerName, strShareName, strShareFolderName, strFolderPath, strUserName, _
                                                           sbMatched.ToString(), sbAdditional.ToString(), strSID, strAccessType, strInherited, strObjectType, _
                                                           QueryList, strPermissions, strInheritKey, strExtraPermissions, blnBasic)
                    Dim strQuery As String = String.Empty
                    If QueryList.Count > 0 Then
                        ' Statements are joined with semicolons so that one
                        ' InsertSearchBulkFolderSecuritySQL call runs them all. If the builder
                        ' added nothing, no call is made.
                        strQuery = String.Join(";", QueryList.ToArray())
                        Call InsertSearchBulkFolderSecuritySQL(_secondTableName, strQuery)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions")
            ' Only resources still flagged as open are closed here; the MDB path clears both flags
            ' after its own normal close.
            If blnOpenRS Then DataAccessHelpers.CloseRecordset(adoRs, True)
            If blnOpen Then DataAccessHelpers.CloseConnection(adoCon)
        End Try
    End Sub

#Region "Check for advanced permissions which matches the basic permissions report"

    ''' <summary>
    ''' Looks up the SID's advanced permission value for the chosen access type and passes it to
    ''' SearchForEqualityPermissions, then stores one row per entry of the two lists, with YES as
    ''' the inherited value. Unlike the first search, this method does not consult NI keys or
    ''' InheritanceMode.
    ''' </summary>
    Public Function SearchForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, _
                                       ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                                       ByVal InheritanceType As String, _
                                       ByVal strShareName As String, ByVal strShareFolderName As String, _
                                       ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean

        Dim AdvancedPermStringList As New List(Of String)
        Dim BasicPermStringList As New List(Of String)
        Dim result As Boolean

        Dim Permission As String = String.Empty

        Try
            Select Case InheritanceType
                Case ALLOW_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, Permission)
                        ' An empty value skips the search, so SearchForEqualityPermissions never
                        ' receives an empty string.
                        If Not String.IsNullOrEmpty(Permission) Then
                            ' The class-level AdvancedPermissions is passed along with the stored
                            ' value. The two local lists start empty and are read only after this
                            ' call, so any entries they hold come from it.
                            Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, Permission, AdvancedPermStringList, BasicPermStringList)
                            If AdvancedPermStringList.Count > 0 Then
                                For Each ad As String In AdvancedPermStringList
                                    Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ad, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            ' Entries in the second list are stored only when ExactPermissions is
                            ' False; when it is True, only entries from the first list are
                            ' reported. And evaluates both sides, which is harmless here.
                            If BasicPermStringList.Count > 0 And ExactPermissions = False Then
                                For Each b As String In BasicPermStringList
                                    Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, b, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If

                ' Repeats the same steps for the DENY key and stores the rows as DENY_ONLY.
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, Permission)
                        If Not String.IsNullOrEmpty(Permission) Then
                            Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, Permission, AdvancedPermStringList, BasicPermStringList)
                            If AdvancedPermStringList.Count > 0 Then
                                For Each ad As String In AdvancedPermStringList
                                    Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ad, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            If BasicPermStringList.Count > 0 And ExactPermissions = False Then
                                For Each b As String In BasicPermStringList
                                    Call StoreSearchBasicPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, b, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' The log entry uses the method name without the _BACK suffix.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try
        Return result
    End Function

#End Region

#End Region

End Class
