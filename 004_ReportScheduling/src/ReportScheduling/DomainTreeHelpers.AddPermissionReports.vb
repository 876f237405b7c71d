' Builds one summary row describing a finished grant, revoke or copy-permission task and writes it
' into the view-report table of whichever back end is configured. Each method first flattens its
' lists into display strings and builds a status message from the success flag and the error list.
' It then calls Zap or ZapSQLTable with a TaskName condition, opens a connection and an empty
' recordset on that table, appends one row, and closes the recordset before the connection. The
' two back ends use different helper pairs for open and close, so every open and close step
' branches on ADConnectionManager.BackEndDatabase the same way.
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Module DomainTreeHelpers
    ''' <summary>
    ''' Writes the report row for a grant task, storing the joined paths, accounts, permissions and
    ''' options together with ACEtype and Applyontotype as given; Reportname is not read. Any
    ''' exception is logged and the database objects are released, so callers never see it.
    ''' </summary>
    Public Sub AddGrantReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String,
                                  ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))

        ' Declared without a type, so AddNew, Update and the field indexer are resolved at run
        ' time against whatever object the open helpers supply.
        Dim objrecordset = Nothing
        Dim objconnection = Nothing
        Dim blnIsOpened As Boolean = False
        Dim blnsuccess As Boolean
        Dim securitytype As String = Nothing
        Dim Permissionstring As String = Nothing
        Dim currentdatetime As String = Nothing
        Dim applyonstring As String = Nothing
        Dim AccountNamestring As String = Nothing
        Dim optionstring As String = Nothing
        Dim statusstring As String = Nothing
        Try
            'Convert the time to string

            currentdatetime = String.Format(CStr(System.DateTime.Now))
            'Here creating the permissions string seperated by comma.
            For Each itm As String In permissions
                ' The separator is added only once the string holds text, so {"Read","Write"}
                ' gives "Read, Write"; an empty list leaves the value Nothing.
                If Permissionstring <> "" Then
                    Permissionstring += ", "
                End If
                Permissionstring += itm
            Next
            'Here creating the option string seperated by comma.
            For Each item As String In selectedoptions
                ' Each option must be non-empty: Substring on an empty string throws, which lands
                ' in the Catch and no row is written.
                Dim lastChar As Char = item.Substring(item.Length - 1, 1)
                If lastChar <> "." Then
                    item += "."
                End If
                ' Options are joined with a single space after each is made to end in a period, so
                ' {"Applied", "Done."} becomes "Applied. Done.".
                If optionstring <> "" Then
                    optionstring += " "
                End If
                optionstring += item
            Next
            'Here creating the path string seperated by comma.
            For Each item As String In pathlst
                If applyonstring <> "" Then
                    applyonstring += ", "
                End If
                applyonstring += item
            Next
            'Here creating the  account name string seperated by comma.
            For Each s As String In selectedAccountlist
                If AccountNamestring <> "" Then
                    AccountNamestring += ", "
                End If
                AccountNamestring += s
            Next
            ' On success any ErrorDescription entries are appended straight after the message with
            ' no separator, so {"A","B"} gives "Task Completed Successfully. AB".
            If IsErrorFreeStatus = True Then
                statusstring = "Task Completed Successfully. "
                If ErrorDescription.Count <> 0 Then
                    For Each errorstring As String In ErrorDescription
                        statusstring += errorstring
                    Next
                End If
            Else
                ' On failure the text breaks onto a new line before the error list, whose entries
                ' are likewise concatenated without separators.
                statusstring = "Task completed with the following errors." + vbNewLine
                statusstring += "Errors: "
                For Each errstring As String In ErrorDescription
                    statusstring += errstring
                Next
            End If
            ' Open the database.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Zap runs against the report table with a TaskName condition before the
                ' connection used for the insert is opened.
                Zap("tblViewReport", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                objconnection = CreateObject("ADODB.Connection")
                blnsuccess = OpenConnection(objconnection, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblViewReport]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =" & "ViewReport")
                blnsuccess = OpenDBConnectionEx(objconnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If
            ' Nothing is written or closed when the connection did not open; a false result here
            ' ends the method silently without logging.
            If blnsuccess = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objrecordset = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no row, so the recordset carries only the table's
                    ' columns and serves purely as a target for AddNew; the optimistic lock allows
                    ' that insert.
                    blnIsOpened = OpenRecordSet(objrecordset, "Select * from " & "[tblViewReport]" & " where 1=2", objconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnIsOpened = OpenRecordsetEx(objconnection, objrecordset, "Select * from " & "[ViewReporttblViewReport]" & " where 1=2")
                End If
                ' The recordset is closed only if it was opened, and always before its connection.
                If blnIsOpened = True Then
                    ' Make new entry.
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Field names must match the report table's columns exactly, including the
                        ' spaces in names such as "Share Path"; Update commits the single new row.
                        objrecordset.AddNew()
                        objrecordset("TaskName") = Managertask
                        objrecordset("Share Path") = applyonstring
                        objrecordset("Account Name") = AccountNamestring
                        objrecordset("Permissions") = Permissionstring
                        objrecordset("AccessType") = ACEtype
                        objrecordset("ApplyOnTo") = Applyontotype
                        objrecordset("Action Performed") = optionstring
                        objrecordset("Date") = currentdatetime
                        objrecordset("Task Status") = statusstring
                        objrecordset.Update()
                    End If
                    'Below close the database
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objrecordset, True)
                    Else
                        CloseRecordsetEx(objrecordset)
                    End If
                End If
                ' The connection is closed with the helper matching the back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objconnection)
                Else
                    CloseDBConnectionEx(objconnection)
                End If
            End If
        Catch ex As Exception
            ' Inside a VB Catch block the Err object reflects the caught exception, so its number
            ' and description identify the failure.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddGrantReport")
            ' Receives whatever objects exist when the failure happened; either may still be
            ' Nothing if the exception came before they were created.
            CloseReportDbObjects(objconnection, objrecordset)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as AddGrantReport, but the access type arrives as a list and is reduced to one
    ''' label, and the success status never includes ErrorDescription.
    ''' </summary>
    Public Sub AddRevokeReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As List(Of String),
                                  ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))

        Dim objrecordset = Nothing
        Dim objconnection = Nothing
        Dim blnIsOpened As Boolean = False
        Dim blnsuccess As Boolean
        Dim securitytype As String = Nothing
        Dim Permissionstring As String = Nothing
        Dim currentdatetime As String = Nothing
        Dim applyonstring As String = Nothing
        Dim AccountNamestring As String = Nothing
        Dim optionstring As String = Nothing
        Dim statusstring As String = Nothing
        Dim AccesTypeString As String = Nothing
        Try
            'Convert the time to string

            currentdatetime = String.Format(CStr(System.DateTime.Now))
            'Here creating the permissions string seperated by comma.
            For Each itm As String In permissions
                If Permissionstring <> "" Then
                    Permissionstring += ", "
                End If
                Permissionstring += itm
            Next
            ' The checks run in priority order: "Both" wins even if "Allow" or "Deny" is also
            ' present, and a list with none of the three leaves AccesTypeString as Nothing.
            If ACEtype.Contains("Both") Then
                AccesTypeString = "Allow & Deny"
            ElseIf ACEtype.Contains("Allow") Then
                AccesTypeString = "Allow"
            ElseIf ACEtype.Contains("Deny") Then
                AccesTypeString = "Deny"
            End If
            'Here creating the option string seperated by comma.
            For Each item As String In selectedoptions
                Dim lastChar As Char = item.Substring(item.Length - 1, 1)
                If lastChar <> "." Then
                    item += "."
                End If
                If optionstring <> "" Then
                    optionstring += " "
                End If
                optionstring += item
            Next
            'Here creating the path string seperated by comma.
            For Each item As String In pathlst
                If applyonstring <> "" Then
                    applyonstring += ", "
                End If
                applyonstring += item
            Next
            'Here creating the  account name string seperated by comma.
            For Each s As String In selectedAccountlist
                If AccountNamestring <> "" Then
                    AccountNamestring += ", "
                End If
                AccountNamestring += s
            Next
            ' Unlike the grant and copy reports, a successful revoke stores the fixed message
            ' only, even when ErrorDescription has entries.
            If IsErrorFreeStatus = True Then
                statusstring = "Task Completed Successfully"
            Else
                statusstring = "Task completed with the following errors." + vbNewLine
                statusstring += "Errors: "
                For Each errstring As String In ErrorDescription
                    statusstring += errstring
                Next
            End If
            ' Open the database.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Both back ends receive the same table and TaskName condition as in the grant
                ' report, so all three methods write to one shared table.
                Zap("tblViewReport", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                objconnection = CreateObject("ADODB.Connection")
                blnsuccess = OpenConnection(objconnection, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblViewReport]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =" & "ViewReport")
                blnsuccess = OpenDBConnectionEx(objconnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If
            If blnsuccess = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objrecordset = CreateObject("ADODB.Recordset")
                    blnIsOpened = OpenRecordSet(objrecordset, "Select * from " & "[tblViewReport]" & " where 1=2", objconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnIsOpened = OpenRecordsetEx(objconnection, objrecordset, "Select * from " & "[ViewReporttblViewReport]" & " where 1=2")
                End If
                If blnIsOpened = True Then
                    ' Make new entry.
                    Err.Clear()
                    If Err.Number = 0 Then
                        objrecordset.AddNew()
                        objrecordset("TaskName") = Managertask
                        objrecordset("Share Path") = applyonstring
                        objrecordset("Account Name") = AccountNamestring
                        objrecordset("Permissions") = Permissionstring
                        ' The AccessType column receives the derived label rather than the raw
                        ' ACEtype list.
                        objrecordset("AccessType") = AccesTypeString
                        objrecordset("ApplyOnTo") = Applyontotype
                        objrecordset("Action Performed") = optionstring
                        objrecordset("Date") = currentdatetime
                        objrecordset("Task Status") = statusstring
                        objrecordset.Update()
                    End If
                    'Below close the database
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objrecordset, True)
                    Else
                        CloseRecordsetEx(objrecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objconnection)
                Else
                    CloseDBConnectionEx(objconnection)
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddRevokeReport")
            CloseReportDbObjects(objconnection, objrecordset)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report row for a copy task, deriving the accounts, per-account rights, access and
    ''' scope from the checked rows of the account ListView instead of from string lists; unchecked
    ''' rows are ignored.
    ''' </summary>
    Public Sub AddCopyPermisssionReport(ByVal Managertask As String, ByVal Sourcepathlst As List(Of String), ByVal Targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))

        Dim objrecordset = Nothing
        Dim objconnection = Nothing
        Dim blnIsOpened As Boolean = False
        Dim blnsuccess As Boolean
        Dim applystring As String = Nothing
        Dim currentdatetime As String = Nothing
        Dim applyonstring As String = Nothing
        Dim AccountNamestring As String = Nothing
        Dim optionstring As String = Nothing
        Dim statusstring As String = Nothing
        Dim securitystring As String = Nothing
        Dim securitytype As String = Nothing
        Dim ApplytoString As String = Nothing
        Try
            'Convert the time to string

            currentdatetime = String.Format(CStr(System.DateTime.Now))
            'Here creating the option string seperated by comma.
            For Each item As String In selectedoptions
                Dim lastChar As Char = item.Substring(item.Length - 1, 1)
                If lastChar <> "." Then
                    item += "."
                End If
                If optionstring <> "" Then
                    optionstring += " "
                End If
                optionstring += item
            Next
            'Here creating the path string seperated by comma.
            For Each item As String In Sourcepathlst
                ' Every source path is followed by an arrow, so sources S1 and S2 with targets T1
                ' and T2 give "S1-->S2-->T1, T2"; with no sources only the target list remains.
                applyonstring += item
                applyonstring += "-->"
            Next
            ' Starting from an empty string lets the separator test work and makes the appended
            ' target text empty rather than Nothing when there are no targets.
            ApplytoString = ""
            For Each item As String In Targetpathlst
                If ApplytoString <> "" Then
                    ApplytoString += ", "
                End If
                ApplytoString += item
            Next
            applyonstring += ApplytoString
            'Here creating the  account name string seperated by comma.
            For Each s As ListViewItem In selectedAccountlist.CheckedItems
                If AccountNamestring <> "" Then
                    AccountNamestring += ", "
                End If
                AccountNamestring += s.Text
            Next
            For Each itm As ListViewItem In selectedAccountlist.CheckedItems
                If securitystring <> "" Then
                    securitystring += ", "
                End If
                ' ListView SubItems include the item's own text at index 0, so index 1 is the
                ' first extra column; every checked row must have at least three entries, or the
                ' indexing below throws into the Catch.
                securitystring += itm.Text + "-->" + itm.SubItems(1).Text
            Next
            For Each itm As ListViewItem In selectedAccountlist.CheckedItems
                ' A row with five entries contributes its fifth column in parentheses, for example
                ' "Users-->(Subfolders)"; a row of any other length is recorded as "Files only".
                If itm.SubItems.Count = 5 Then
                    If securitytype <> "" Then
                        securitytype += ", "
                    End If
                    securitytype += itm.Text + "-->" + "(" + itm.SubItems(4).Text + ")"
                Else
                    If securitytype <> "" Then
                        securitytype += ", "
                    End If
                    securitytype += itm.Text + "-->" + "Files only"
                End If
            Next
            For Each itm As ListViewItem In selectedAccountlist.CheckedItems
                If applystring <> "" Then
                    applystring += ", "
                End If
                ' Pairs each account with its third column, producing text such as "Users-->Read,
                ' Admins-->Full".
                applystring = applystring + itm.Text + "-->" + itm.SubItems(2).Text
            Next
            ' Status is built as in the grant report, with success-time messages appended directly
            ' after the fixed text.
            If IsErrorFreeStatus = True Then
                statusstring = "Task Completed Successfully. "
                If ErrorDescription.Count <> 0 Then
                    For Each errorstring As String In ErrorDescription
                        statusstring += errorstring
                    Next
                End If
            Else
                statusstring = "Task completed with the following errors." + vbNewLine
                statusstring += "Errors: "
                For Each errstring As String In ErrorDescription
                    statusstring += errstring
                Next
            End If
            ' Open the database.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblViewReport", StartupHelpers.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                objconnection = CreateObject("ADODB.Connection")
                blnsuccess = OpenConnection(objconnection, StartupHelpers.GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblViewReport]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =" & "ViewReport")
                blnsuccess = OpenDBConnectionEx(objconnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If
            If blnsuccess = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objrecordset = CreateObject("ADODB.Recordset")
                    ' As in the other methods, the always-false condition gives an empty,
                    ' insertable recordset on the shared report table.
                    blnIsOpened = OpenRecordSet(objrecordset, "Select * from " & "[tblViewReport]" & " where 1=2", objconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnIsOpened = OpenRecordsetEx(objconnection, objrecordset, "Select * from " & "[ViewReporttblViewReport]" & " where 1=2")
                End If
                If blnIsOpened = True Then
                    ' Make new entry.
                    Err.Clear()
                    If Err.Number = 0 Then
                        objrecordset.AddNew()
                        objrecordset("TaskName") = Managertask
                        ' The Permissions, AccessType and ApplyOnTo columns here hold the
                        ' per-account strings built from columns 2, 1 and 4 respectively, trimmed
                        ' of outer spaces, rather than flat lists.
                        objrecordset("Account Name") = AccountNamestring
                        objrecordset("Date") = currentdatetime
                        objrecordset("Share Path") = applyonstring
                        objrecordset("Permissions") = Trim(applystring)
                        objrecordset("AccessType") = Trim(securitystring)
                        objrecordset("ApplyOnTo") = Trim(securitytype)
                        objrecordset("Action Performed") = optionstring
                        objrecordset("Task Status") = statusstring
                        objrecordset.Update()
                    End If
                    'Below close the database
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Closing mirrors the open branch, recordset first and then the
                        ' connection.
                        CloseRecordset(objrecordset, True)
                    Else
                        CloseRecordsetEx(objrecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objconnection)
                Else
                    CloseDBConnectionEx(objconnection)
                End If
            End If
        Catch ex As Exception
            ' The logged routine name identifies this method in the log even though the spelling
            ' differs from the method's declared name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddCopyPermissionReport")
            CloseReportDbObjects(objconnection, objrecordset)
        End Try
    End Sub

End Module
End Namespace
