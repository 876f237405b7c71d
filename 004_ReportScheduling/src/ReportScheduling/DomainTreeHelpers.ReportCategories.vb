' Sorts report names into a two-level category scheme and builds the UI pieces that display those
' reports. GetCategoryForReports first tries exact built-in names, then falls back to substring
' matching on hyphenated standard names. In that fallback it derives the sub-category through
' GetRootCategoryForStandardReports, which keeps the text after the first hyphen. The two tree
' loaders use the same helper to group archive entries under one node per derived name. The
' remaining helpers append formatted text to a RichTextBox, read up to seven key column names for
' a report from a database table, and turn an archive file name into a readable date and time.
Imports VB = Microsoft.VisualBasic
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Both category arguments are ByRef and are only ever assigned, never cleared, so the caller
    ''' should pass them empty. A value that comes in non-empty stays and can stop the fallback
    ''' matching below. Any exception is swallowed, leaving whatever had been set so far.
    ''' </summary>
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef RootCategory As String, ByRef SubRootcategory As String)
        Try

            ' Each comparison is exact and case-sensitive, so a built-in name with different
            ' casing or extra text matches no case and falls through to the substring tests.
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for specific users and groups on folders", "List of effective permissions for users and groups on files", "List of effective permissions for specific users and groups on files"

                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Permission"
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"

                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Domains"

                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"

                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Shares and Resources"

                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"

                    RootCategory = "Builtin-reports"
                    SubRootcategory = "User and Groups"

            End Select

            ' Reached when no built-in case matched. Or evaluates both tests, which does no harm
            ' here because IsNullOrEmpty accepts Nothing.
            If String.IsNullOrEmpty(RootCategory) Or String.IsNullOrEmpty(SubRootcategory) Then


                ' These are substring tests rather than equality, so a name with extra text around
                ' one of these fragments still matches. The domain list is checked first, so a
                ' name matching both lists lands in "Domain reports". A name matching neither list
                ' leaves both outputs unchanged.
                If ReportName.Contains("Domains-Trust") Or
                       ReportName.Contains("Current Status-Summary") Or
                       ReportName.Contains("Display Configuration-Monitor Info") Or ReportName.Contains("Display Configuration-Video Adapter Info") Or ReportName.Contains("Domains-Applications") Or ReportName.Contains("Domains-Shares") Or ReportName.Contains("Domains-Summary") Or ReportName.Contains("Environment Info-Summary") Or ReportName.Contains("Hardware Info-BIOS Info") Or ReportName.Contains("Hardware Info-Disk Drives") Or ReportName.Contains("Hardware Info-Physical Memory") Or ReportName.Contains("Hardware Info-Processors") Or ReportName.Contains("Hardware Info-Summary") Or ReportName.Contains("Internet Explorer Configuration-Summary") Or ReportName.Contains("Network Configuration-IP Configuration") Or ReportName.Contains("Network Configuration-Login Profiles") Or ReportName.Contains("Network Configuration-Network Adapters") Or ReportName.Contains("Network Configuration-Network Protocols") Or ReportName.Contains("Operating System & Hot Fixes-Hot Fixes") Or ReportName.Contains("Operating System & Hot Fixes-Operating System Configuration") Or ReportName.Contains("Printer Info-Printers") Then

                    RootCategory = "Domain reports"
                    ' The sub-category is the text after the first hyphen, e.g. "Hardware
                    ' Info-BIOS Info" gives "BIOS Info".
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)
                ElseIf ReportName.Contains("Events-Application") Or
                       ReportName.Contains("Events-Security") Or
                       ReportName.Contains("Events-System") Or
                       ReportName.Contains("Policies-Account Lockout") Or
                       ReportName.Contains("Policies-Audit") Or
                       ReportName.Contains("Policies-IP Security") Or
                       ReportName.Contains("Policies-Password") Or
                       ReportName.Contains("Policies-Security Options") Or
                       ReportName.Contains("Policies-User Rights Assignment") Or
                       ReportName.Contains("Services-Control") Or
                       ReportName.Contains("Services-Dependency") Or
                       ReportName.Contains("Services-General") Or
                       ReportName.Contains("Shares and Resources-Current Sessions") Or
                       ReportName.Contains("Shares and Resources-Data Sources") Or
                       ReportName.Contains("Shares and Resources-Disks") Or
                       ReportName.Contains("Shares and Resources-Open Files") Or
                       ReportName.Contains("Shares and Resources-Others") Or
                       ReportName.Contains("Shares and Resources-Printers") Or
                       ReportName.Contains("Shares and Resources-Replication") Or
                       ReportName.Contains("Shares and Resources-Scheduled Tasks") Or
                       ReportName.Contains("Shares and Resources-Shares") Or
                       ReportName.Contains("Users and Groups-General") Or
                       ReportName.Contains("Users and Groups-Group-Members") Or
                       ReportName.Contains("Users and Groups-Logon") Or
                       ReportName.Contains("Users and Groups-Privileges") Or
                       ReportName.Contains("Users and Groups-Status") Or
                       ReportName.Contains("Users and Groups-User-Groups") Then


                    RootCategory = "Server reports"
                    ' Same derivation; the split happens only once, so "Users and
                    ' Groups-Group-Members" gives "Group-Members".
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)


                End If


            End If
        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Sets Rootname on every path that does not throw. It becomes the part after the first hyphen,
    ''' or the whole name when there is no hyphen, so "Events-System" yields "System" and "Summary"
    ''' yields "Summary". An empty name yields an empty string.
    ''' </summary>
    Public Sub GetRootCategoryForStandardReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            If Not (ReportName = "") And ReportName.Contains("-") Then


                ' The limit of 2 keeps any later hyphens inside the second element, so the tail is
                ' never cut further.
                Dim strarr As String() = Split(ReportName, "-", 2)
                Rootname = strarr(1)

            Else

                Rootname = ReportName


            End If
        Catch ex As Exception
            ' On failure Rootname keeps the value it came in with, and the error is only logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetRootCategoryForStandardReports")

        End Try

    End Sub

    ''' <summary>
    ''' Appends text at the end of the box in bold. The three Make* helpers share the same steps and
    ''' differ only in font style, so successive calls build one run of mixed-format text.
    ''' </summary>
    Public Sub MakeBold(ByVal inputtext As String, ByVal item As RichTextBox)
        With item
            ' Placing the caret at the end with zero length makes the font and colour set next
            ' apply to the text about to be inserted, not to existing text.
            .SelectionStart = VB.Len(.Text)
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Bold)
            .SelectionColor = Color.Black
            ' Assigning SelectedText inserts at the caret using the selection formatting set just
            ' above, so the font and colour must be set first.
            .SelectedText = inputtext
            ' Moves the caret past the new text so the next call appends after it instead of
            ' before it.
            .SelectionStart = VB.Len(.Text)
        End With
    End Sub
    Public Sub MakeNormal(ByVal inputtext As String, ByVal item As RichTextBox)
        With item
            .SelectionStart = VB.Len(.Text)
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Regular)
            .SelectionColor = Color.Black
            .SelectedText = inputtext
            .SelectionStart = VB.Len(.Text)
        End With
    End Sub
    Public Sub MakeUnderline(ByVal inputtext As String, ByVal item As RichTextBox)
        With item
            .SelectionStart = VB.Len(.Text)
            ' Combines bold with underline, so this style is also bold.
            .SelectionFont = New Font("Tahoma", 10, FontStyle.Bold Or FontStyle.Underline)
            .SelectionColor = Color.Black
            .SelectedText = inputtext
            .SelectionStart = VB.Len(.Text)
        End With
    End Sub
    ''' <summary>
    ''' Fills primarykeys with the non-empty values of columns Key1 to Key7 from the first row
    ''' stored for the given report. The list is cleared first, so on any failure or missing row the
    ''' caller gets an empty or partly filled list and no error.
    ''' </summary>
    Private Sub LoadPrimaryKeys(ByVal ReportName As String, ByRef primarykeys As List(Of String))
        Dim conobj As New Object
        Dim recobj As New Object
        Dim sqlstr As String = String.Empty

        Dim count As Integer

        primarykeys.Clear()
        Try
            Dim inifilenames As String = "NTFSManagerInfo.src"
            ' The connection and recordset are late-bound objects, so their members are resolved
            ' at run time and any mistake there surfaces only as an exception caught below.
            Dim ret As Boolean = OpenConnection(conobj, mGlob.CurrentPath(inifilenames, True))
            If ret Then
                sqlstr = "Select * from [tblPrimaryKeyList] where [Report Name]=" & Quotes(ReportName)
                ret = OpenRecordSet(recobj, sqlstr, conobj, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                If ret Then
                    If Not recobj.Eof Then
                        ' Only the first matching row is read. The loop visits the seven fixed
                        ' column names and skips empty ones, so gaps between them are closed up in
                        ' the list.
                        For count = 1 To 7 'Maximum -7 keyname columns will be there
                            If (recobj("Key" & count).value <> "") Then
                                primarykeys.Add(recobj("Key" & count).value)
                            End If
                        Next
                    End If
                End If

            End If
        Catch ex As Exception
        Finally
            ' Each Close has its own Try, so a failure closing the recordset, including one that
            ' was never opened, does not stop the connection from closing.
            Try
                recobj.Close()
            Catch
            End Try
            Try
                conobj.Close()
            Catch
            End Try
        End Try


    End Sub
    ''' <summary>
    ''' Returns the long-date form of the archive's export date, then two spaces, then its time, or
    ''' an empty string if any step fails.
    ''' </summary>
    Public Function GetArchiveFormatDetails(ByVal inputpath As String) As String
        Dim returnstring As String = String.Empty
        Dim exportdateandtime As String = String.Empty
        Dim time As String = String.Empty
        Try
            ' Only the file-name part of the path is passed, so the date and time must come from
            ' the name itself.
            Call GetExportDateandTime(System.IO.Path.GetFileName(inputpath), exportdateandtime, time)
            ' CDate parses the date text using the current culture. Text it cannot parse throws
            ' before returnstring is assigned, which is why the result stays empty on failure.
            returnstring = FormatDateTime(CDate(exportdateandtime), DateFormat.LongDate)
            returnstring = returnstring & Space(2) & time
        Catch ex As Exception
        End Try
        Return returnstring
    End Function
    ''' <summary>
    ''' Rebuilds the tree as a root node, then one group node per derived name, then one leaf per
    ''' list item. It behaves like LoadTreeviewItemsResultWindow, except that errors here are
    ''' swallowed without logging.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindowCompareresults(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As TreeView)

        Try
            ' The tree is cleared even when the list is Nothing, so a Nothing list leaves an empty
            ' tree.
            trvview.Nodes.Clear()
            If Not (Itemstoload Is Nothing) Then
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes.Item("ArchiveNamesRootNode").ForeColor = Color.Blue
                trvview.Nodes.Item("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes.Item("ArchiveNamesRootNode").SelectedImageKey = "root"

                For Each Listitem As String In Itemstoload
                    Dim rootname As String = String.Empty
                    ' Items are grouped by the text after the first hyphen, so "Hardware Info-Disk
                    ' Drives" sits under a group named "Disk Drives". An item without a hyphen
                    ' gets a group of its own name.
                    GetRootCategoryForStandardReports(Listitem, rootname)
                    ' Node keys carry a different prefix per level, so a group key and a leaf key
                    ' never collide, even when the group name equals the item name.
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" & rootname) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & rootname, rootname)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).SelectedImageKey = "root1"
                        ' The group was created just above and has no children, so this test
                        ' always passes here.
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.ContainsKey("ArchiveNamesSubNodes1" & Listitem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.Add("ArchiveNamesSubNodes1" & Listitem, Listitem)
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).ImageKey = "root2"
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).SelectedImageKey = "root2"
                        End If
                    Else
                        ' A duplicate item in the list adds no second leaf, but the leaf's images
                        ' are set again either way.
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.ContainsKey("ArchiveNamesSubNodes1" & Listitem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.Add("ArchiveNamesSubNodes1" & Listitem, Listitem)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).SelectedImageKey = "root2"
                    End If

                Next
            End If
            ' Expands every level so all leaves are visible after loading.
            trvview.ExpandAll()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same three-level tree as the Compareresults loader, but logs errors instead of
    ''' dropping them.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindow(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As TreeView, ByVal IsCompareall As Boolean)

        Try
            trvview.Nodes.Clear()
            If Not (Itemstoload Is Nothing) Then
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes.Item("ArchiveNamesRootNode").ForeColor = Color.Blue
                trvview.Nodes.Item("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes.Item("ArchiveNamesRootNode").SelectedImageKey = "root"

                For Each Listitem As String In Itemstoload
                    Dim rootname As String = String.Empty
                    GetRootCategoryForStandardReports(Listitem, rootname)
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" & rootname) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & rootname, rootname)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).SelectedImageKey = "root1"
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.ContainsKey("ArchiveNamesSubNodes1" & Listitem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.Add("ArchiveNamesSubNodes1" & Listitem, Listitem)
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).ImageKey = "root2"
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).SelectedImageKey = "root2"
                        End If
                    Else
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.ContainsKey("ArchiveNamesSubNodes1" & Listitem) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes.Add("ArchiveNamesSubNodes1" & Listitem, Listitem)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rootname).Nodes("ArchiveNamesSubNodes1" & Listitem).SelectedImageKey = "root2"
                    End If

                Next
            End If
            trvview.ExpandAll()
        Catch ex As Exception
            ' An exception partway through the loop leaves the nodes added so far in place, and
            ' ExpandAll is skipped.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadTreeViewItemsResultWindow")
        End Try
    End Sub

End Module
End Namespace
