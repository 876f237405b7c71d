Imports System
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Threading
Imports NTFSManagerCommon
Imports Data.DatabaseModule
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class DataHandler

    ''' <summary>
    ''' Rebuilds the default key-column list in the archive's tblPrimaryKeyList: the table is
    ''' cleared, then every standard, server and built-in report row is inserted, but only if
    ''' the table reads as empty. Failures are logged here and never reach the caller.
    ''' </summary>
    Public Sub UpdateNewPrimaryKeys()
        ' Both references are late-bound Object values set to Nothing up front. The Finally block
        ' can then pass them to the close helpers even when CreateObject or the delete throws
        ' before either is assigned. Member calls such as execute, EOF and bof are resolved at run
        ' time, so their spelling case does not matter.
        Dim objConn As Object = Nothing
        ' The recordset is used only for the emptiness check below and is never read or written
        ' row by row. The inserts all go through the connection's execute method instead.
        Dim objRs As Object = Nothing
        ' The Try begins before DeleteTableRows. An exception from the delete therefore jumps
        ' straight to the Catch block, and the connection is never opened and nothing is inserted.
        Try
            ' The delete must run before the emptiness check. If any rows are still present
            ' when the recordset opens, the whole insert block is skipped, so rows are never
            ' added on top of existing ones.
            DeleteTableRows("tblPrimaryKeyList", CurrentPath("Archive.src", True), "")
            ' CreateObject looks up the ADO ProgID through COM. If ADO is not registered on the
            ' machine, an exception is raised here and is logged by the Catch block, with both
            ' references still Nothing.
            objConn = CreateObject("ADODB.Connection")
            ' The recordset object is created before the connection is opened. It stays unopened
            ' if OpenConnection fails, and the Finally block still hands it to CloseRecordset.
            objRs = CreateObject("ADODB.Recordset")
            ' The same CurrentPath arguments are passed here as to the delete, so the emptiness
            ' check reads the table just cleared. If OpenConnection returns False, no exception is
            ' raised and nothing is logged from this method. The table is then left in whatever
            ' state the delete produced.
            If Data.DatabaseModule.OpenConnection(objConn, CurrentPath("Archive.src", True)) = True Then
                ' AndAlso means EOF and BOF are only read once OpenRecordSet has succeeded. In
                ' ADO, EOF and BOF are both true only for an empty recordset. The recordset is
                ' used only for this check, so a forward-only server cursor is enough.
                If Data.DatabaseModule.OpenRecordSet(objRs, "Select * from tblPrimaryKeyList", objConn, CursorKind.adOpenForwardOnly, LockKind.adLockOptimistic, CursorLocationKind.adUseServer) = True AndAlso (objRs.EOF And objRs.bof) Then
                    ' Each insert supplies exactly 12 positional values with no column list:
                    ' report name, category, then ten key-column slots padded with empty
                    ' strings. For example, 'Domains-Shares' uses 2 + 5 named keys + 5 blanks.
                    ' The order and count must match the table's columns. adExecuteNoRecords
                    ' keeps ADO from building a recordset for these statements.
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The full run writes 78 rows: 21 'Standard', 25 'Server' (the three event
                    ' rows included) and 32 'Built-in'. The second column is the only thing that
                    ' separates these groups in the table.
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                    ' Five named keys plus five blanks fill the ten key slots. The 'List of
                    ' applications installed in a machine' row further down uses the same five-key
                    ' layout.
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , mGlob.adExecuteNoRecords)
                    ' Three named keys here (host, adapter name and IP address) leave seven blank
                    ' slots, giving 2 + 3 + 7 = 12 values.
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' Both the adapter name and the adapter ID are keys, so two adapters with the
                    ' same name on one host still give distinct key tuples.
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' With only 'Host Name' as a key, the row is 2 + 1 named key + 9 blanks = 12
                    ' values. Every row from here to the end of the 'Standard' group uses this
                    ' one-key shape.
                    objConn.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' This is the last 'Standard' row. All 21 rows in that group start their key
                    ' list with 'Host Name', which the first 'Server' rows below do not.
                    objConn.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)

                    ' Rows from here to the events block use the 'Server' category; the rows
                    ' above use 'Standard'.
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' In the 'Server' group, no row puts 'Host Name' first. The first key is the
                    ' user, group, share, drive, resource, task, path or client name that each
                    ' report lists.
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' Two keys are used here: a share is identified by its name together with its
                    ' path.
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' A session is keyed by client plus user, so one user connected from two
                    ' clients yields two distinct key tuples.
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The three keys are share name, folder or file path, and folder or file name,
                    ' leaving seven blank slots.
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The replication report uses 'Path' and 'Extent' as its two keys, in that
                    ' slot order.
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The three service reports on this line and the next two key on 'Display
                    ' Name' alone, with nine blank slots each.
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)

                    ' The three event logs share the same key columns. Date and time are both
                    ' needed to tell entries from one computer apart.
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The security log uses exactly the same three key columns as the application
                    ' log row above, so all event rows can be read the same way.
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , mGlob.adExecuteNoRecords)


                    ' 'Built-in' rows start here. The folder and file permission reports use
                    ' the most key slots, up to 8 of the 10 available.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','','','')", , mGlob.adExecuteNoRecords)
                    ' This row drops 'Inherited' and 'Apply To' from the specific-users row above.
                    ' It keeps five named keys and five blanks.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                    ' Eight named keys plus two blanks make this the widest key list in the table.
                    ' 'Type(Inherited & Explicit)' here has no space before the parenthesis,
                    ' unlike the effective-permission rows.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','Type(Inherited & Explicit)','','')", , mGlob.adExecuteNoRecords)
                    ' The file variants replace 'Folder Path' and 'Sub-Folders' with three
                    ' 'Folder/File' columns (path, name and type). That brings the key count to
                    ' eight with two blanks.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , mGlob.adExecuteNoRecords)
                    ' The key columns are identical to the specific-users file row above; only the
                    ' report name in the first column differs.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , mGlob.adExecuteNoRecords)

                    ' Effective-permission reports key on 'User/Group Name' and the
                    ' effective-permission value rather than on 'Security'. Folder and file
                    ' variants differ only in the path, name and type columns.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
                    ' Seven named keys plus three blanks are used here, one more than the folder
                    ' version because the three 'Folder/File' columns replace the two folder
                    ' columns.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)
                    ' 'Insert' is capitalised here while other statements use 'insert'; SQL
                    ' keywords are not case-sensitive, so the statement behaves the same. The key
                    ' columns match the non-specific folder row above.
                    objConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
                    ' The key columns match the file row on the line before the previous one. Only
                    ' the 'specific' wording in the report name distinguishes the two rows.
                    objConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)


                    ' Domain and account reports. Most key on the domain or server plus one
                    ' account, server or member name.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' 'Server Name' comes before 'Domain Name' here and in 'List of Windows
                    ' Servers'. The application-server rows below use the reverse order, with the
                    ' domain first.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The report name includes commas and parentheses inside the quoted literal.
                    ' They are part of the stored text and do not split the value.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' From this row on, every account report keys on 'Domain/Server' first and
                    ' then one account, user or member name.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The report name opens a parenthesis without closing it. It is stored exactly
                    ' as written, and other lookups by report name must match this text character
                    ' for character.
                    objConn.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' This is the only account report with three keys: group membership is
                    ' identified by member name and group name within each domain or server.
                    objConn.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','Member Name','Group Name','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','Account Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' This closes the account reports. All of them use two named keys except the
                    ' local administrators row, which uses three.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','User Name','','','','','','','','')", , mGlob.adExecuteNoRecords)

                    ' Share, printer, drive, task and application reports. The applications
                    ' row repeats the key columns of 'Domains-Applications', with
                    ' 'Domain/Server' in place of 'Host Name'.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The named keys repeat those of 'Domains-Shares', with 'Domain/Server' taking
                    ' the place of 'Host Name'.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' The drive letter together with 'Domain/Server' identifies a row, so the same
                    ' letter on different machines stays distinct.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
                    ' This is the last insert. It uses five named keys plus five blanks, giving 12
                    ' values like every other row.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','Version','Path','Installed Date','','','','','')", , mGlob.adExecuteNoRecords)

                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description come from the caught exception. The inserts are
            ' not wrapped in a transaction, so an error part way through leaves the rows
            ' already written. The next call clears the table again before re-inserting.
            WriteToLog(Err.Number, Err.Description, "DataHandler", "UpdateNewPrimaryKeys")
        Finally
            ' Runs on every path, also when OpenConnection returned False or an exception was
            ' raised. Both helpers clear the references.
            Data.DatabaseModule.CloseRecordset(objRs, True)
            ' The recordset is closed on the line above before its connection is closed here. A
            ' recordset opened on a connection should be released before that connection goes
            ' away.
            Data.DatabaseModule.CloseConnection(objConn)
        End Try
    End Sub

End Class
