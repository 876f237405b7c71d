' Fills the primary-key list table with its default rows the first time it is found empty, giving
' each report name a category and the column names that make up its key. A forward-only recordset
' over the table serves only as the emptiness test. When that recordset holds no rows, 76 literal
' INSERT statements run one after another on the same connection object, and the recordset is
' closed afterward. The connection must already be open before the call, since the recordset uses
' it as its active connection and every insert executes through it. When the table already has any
' row, the method leaves it untouched, so calling it again adds nothing.
Partial Public Class DataHandler

    ''' <summary>
    ''' Takes the connection late-bound as Object, so every call on it resolves at run time and a
    ''' misspelled member fails only when that line is reached. ByRef has no visible effect here
    ''' because the parameter is never reassigned.
    ''' </summary>
    Private Sub SeedPrimaryKeyList(ByRef Des As Object)

        Dim rs As Object
        ' Created through COM by ProgID rather than through a typed reference, so the ADO library
        ' must be registered on the machine at run time. A missing registration raises an error
        ' here, before any row is inserted.
        rs = CreateObject("ADODB.Recordset")
        ' Selects every row only to learn whether any exists, and the forward-only cursor is the
        ' lightest kind for a single pass. Nothing is edited through this recordset, so the lock
        ' setting is never exercised. The enum values come from the application's own database
        ' module and are passed straight to ADO.
        rs.Open("Select * from tblPrimaryKeyList", Des, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)

        ' BOF and EOF are both true only when the opened recordset has no rows, so seeding happens
        ' solely on an empty table. Even one existing row skips all inserts. If an earlier run
        ' stopped partway through this block, the rows it managed to add keep later calls from
        ' filling in the rest.
        If rs.EOF And rs.bof Then

            ' Each INSERT omits a column list and gives exactly twelve values in table order: the
            ' report name, its category, then ten key-column slots filled from the left and padded
            ' with empty strings. Here 'Domains-Summary' uses one slot ('Host Name') and nine
            ' blanks, so 1 + 1 + 1 + 9 = 12. Adding or reordering table columns breaks every
            ' statement at once, and a name containing an apostrophe would need it doubled inside
            ' these single-quoted literals.
            Des.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' This row has a multi-column key: five slots (Host Name, Share Name, Path, User Name,
            ' Security) plus five blanks, which keeps the count at twelve values. The key slots
            ' are order-sensitive because they fill the table's columns by position.
            Des.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' Names in the 'Standard' rows join a section and an item with a hyphen, e.g. 'Network
            ' Configuration' and 'IP Configuration'. The text is stored exactly as written, spaces
            ' and punctuation included.
            Des.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' Every Hardware Info row uses 'Host Name' as its only key column, with nine blank
            ' slots after it.
            Des.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' From here to the Events rows the category is 'Server' rather than 'Standard'. The
            ' name 'Users and Groups-Group-Members' shows that the item part can itself contain a
            ' hyphen, so a hyphen does not mark a unique split point in these names.
            Des.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            ' Key slots hold literal text. After 'Drive' and 'Capacity(MB)' this row stores the
            ' single letters 'c' and 'd' in slots three and four, and they are kept as ordinary
            ' values like any other string.
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' Each of the six Policies rows stores the letters 'a' through 'd' in its first four
            ' key slots and blanks in the remaining six, giving 2 + 4 + 6 = 12 values like every
            ' other row.
            Des.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' The third key value here begins with a space (' Computer Name'). It is inserted as
            ' written, so that column's text for the three Events rows differs from an unspaced
            ' 'Computer Name'.
            Des.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' The remaining rows use the 'Built-in' category and long descriptive names instead of
            ' section-item pairs. Several of them again mix real column names with the letters
            ' 'b', 'c' and 'd'.
            Des.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            ' This is the widest key in the table: six slots (Folder Path through Effective
            ' Permissions) and four blanks, so 2 + 6 + 4 = 12 values. Parentheses and ampersands
            ' need no escaping inside the quoted literals, unlike an apostrophe.
            Des.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            Des.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            ' The first key value 'Domain ' carries a trailing space and is stored with it, so it
            ' differs from the 'Domain' used by the next rows.
            Des.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' The ten account-related rows from here on all key on 'Domain/Server' alone.
            Des.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

            ' From here each row pairs 'Domain/Server' with a second key, such as the share,
            ' printer, drive, task or application name.
            Des.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Des.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','','','','','','','','')", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

        End If

        ' Runs only after the inserts, so the recordset opened for the emptiness check stays open
        ' on the same connection while they execute. An error raised by any insert leaves this
        ' line unreached, since the method has no error handling.
        rs.Close()
        rs = Nothing

    End Sub

End Class
