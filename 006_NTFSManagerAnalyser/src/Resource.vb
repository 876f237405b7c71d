' Builds SQL text for one host's resource report and runs the collection of that report's data
' into either an Access (MDB) or a SQL Server back end. Every member reads the current tab, host,
' table-name prefix and database names from the shared data handler, so that handler must be set
' up before any property is read or Collect is called. Query assembles its parts from Fields (or a
' custom field list), ALStr_From, an optional filter, ALStr_Order and ALStr_OrderBy. Collect
' checks the stored report status and may clear the host's old rows. It then gives an ARKInfo COM
' object either empty recordsets or an MDB flag, lets it gather the data, and rereads the status.
' Folder and file tabs are routed to CollectFolders and CollectFiles instead.
Imports Microsoft.VisualBasic.Compatibility
Imports Data
Imports NTFSManagerCommon

''' <summary>
''' The ProgId attribute registers the class for COM clients under this name, so late-bound callers
''' can create it from that string.
''' </summary>
<System.Runtime.InteropServices.ProgId("Resource_NET.Resource")> _
Public Class Resource

    ' Class to Handle User Machine/Resource Collction

    Private pStr_ListOptions As String
    ''' <summary>
    ''' The share list is handed unchanged to GetFolderDetails and GetFileDetails; this class never
    ''' parses it.
    ''' </summary>
    Private pStr_ListOfShares As String
    ''' <summary>
    ''' ListWhat is passed only to GetFolderDetails; no query built in this class reads it.
    ''' </summary>
    Private pInt_ListWhat As Short
    ''' <summary>
    ''' Enumerate is passed to both folder and file collection and plays no part in the SQL text.
    ''' </summary>
    Private pB_Enumerate As Boolean
    ''' <summary>
    ''' HideIdenticalPermissions is passed to both folder and file collection and plays no part in
    ''' the SQL text.
    ''' </summary>
    Private pB_HideIdenticalPermissions As Boolean
    ''' <summary>
    ''' This folder depth is passed to both GetFolderDetails and GetFileDetails.
    ''' </summary>
    Private pInt_SubFolderLevel As Short

    ''' <summary>
    ''' The shared source of the current tab, the host, the table-name prefix (Gstr_TableTimeStamp)
    ''' and the database names for every query and collection step. A fresh handler is created with
    ''' each instance and can be replaced through GObj_DataHandler.
    ''' </summary>
    Private mObj_DataHandler As New NTFSManagerAnalyser.DataHandler

    ''' <summary>
    ''' The property is setter-only so callers can inject their own handler. The Object value is
    ''' converted to DataHandler on assignment, so a value of any other type raises an
    ''' InvalidCastException at run time.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            mObj_DataHandler = Value
        End Set
    End Property

    Public Property ListOfShares() As String
        Get
            ListOfShares = pStr_ListOfShares
        End Get
        Set(ByVal Value As String)
            pStr_ListOfShares = Value
        End Set
    End Property

    ''' <summary>
    ''' The value "Contents" switches the Folders tab to a plain folder listing: Fields then returns
    ''' only name and path, and ALStr_From reads tblFolders without joining the security table. Any
    ''' other value keeps the joined permissions view.
    ''' </summary>
    Public Property ListOption() As String
        Get
            ListOption = pStr_ListOptions
        End Get
        Set(ByVal Value As String)
            pStr_ListOptions = Value
        End Set
    End Property

    Public Property ListWhat() As Short
        Get
            ListWhat = pInt_ListWhat
        End Get
        Set(ByVal Value As Short)
            pInt_ListWhat = Value
        End Set
    End Property

    Public Property Enumerate() As Boolean
        Get
            Enumerate = pB_Enumerate
        End Get
        Set(ByVal Value As Boolean)
            pB_Enumerate = Value
        End Set
    End Property

    Public Property SubFolderLevel() As Short
        Get
            Return pInt_SubFolderLevel
        End Get
        Set(ByVal value As Short)
            pInt_SubFolderLevel = value
        End Set
    End Property

    Public Property HideIdenticalPermissions() As Boolean
        Get
            HideIdenticalPermissions = pB_HideIdenticalPermissions
        End Get
        Set(ByVal AB_Visible As Boolean)
            pB_HideIdenticalPermissions = AB_Visible
        End Set
    End Property

    ''' <summary>
    ''' Each read builds and returns a new array, so callers may change the result freely.
    ''' </summary>
    Public ReadOnly Property Categories() As String()
        Get
            Dim AOps(0) As String

            AOps(0) = ("Shares")
            Categories = AOps.Clone
        End Get
    End Property
    ''' <summary>
    ''' Follows the same pattern as Categories but with four names; each one matches a tab name that
    ''' ALStr_From and Tables recognise once the "Resources-" prefix is stripped.
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            Dim AOps(3) As String

            AOps(0) = ("Disks")
            AOps(1) = ("Printers")
            AOps(2) = ("Data Sources")
            AOps(3) = ("Scheduled Tasks")
            CompCategories = AOps.Clone
        End Get
    End Property

    ''' <summary>
    ''' Query appends this GROUP BY clause just before the ORDER BY. Its column lists equal the
    ''' Folders and Files field lists (Files also groups by [SNo]), so identical rows produced by
    ''' the join collapse into one. Other tabs get an empty string and no grouping.
    ''' </summary>
    Private ReadOnly Property ALStr_Order() As String
        Get
            'used when forming the Query
            With mObj_DataHandler
                ' GStr_Tab carries a "Resources-" prefix; for example, "Resources-Files" becomes
                ' "Files" before matching.
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Folders"
                        ALStr_Order = " GROUP BY [Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"

                    Case "Files"
                        ALStr_Order = " GROUP BY [Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To], [SNo]"

                    Case Else
                        ALStr_Order = ""
                End Select
            End With
        End Get
    End Property

    ''' <summary>
    ''' Only the Files tab gets an ORDER BY. For any other tab no Case matches and the property
    ''' returns Nothing, which the &amp; concatenation in Query treats as an empty string.
    ''' </summary>
    Private ReadOnly Property ALStr_OrderBy() As String
        Get
            'used when forming the Query
            With mObj_DataHandler
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Files"
                        ALStr_OrderBy = " ORDER BY [SNo], [Folder/File Type] DESC"
                End Select
            End With
        End Get
    End Property

    ''' <summary>
    ''' Builds the FROM/WHERE part for the current tab, always limited to one host. The host name is
    ''' prefixed with "\\" and quoted, so for host SRV1 the condition compares [Host Name] with the
    ''' quoted "\\SRV1". Under MDB, table names are bare; under SQL, most are qualified as
    ''' [NTFSSecurityManager-&lt;this computer's name&gt;].dbo.[&lt;prefix&gt;tbl...], where the
    ''' prefix is Gstr_TableTimeStamp. The returned text already contains Where, so Query adds
    ''' further conditions with And.
    ''' </summary>
    Private ReadOnly Property ALStr_From() As String
        Get
            'used when forming the Query
            With mObj_DataHandler
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Shares"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' Pairs each tblDisk row with its tblDiskSecurity rows by host name
                            ' and share name.
                            ALStr_From = " From tblDisk, tblDiskSecurity Where tblDisk.[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And tblDisk.[Host Name] = tblDiskSecurity.[Host Name] And [Share Name]=SecShareName"
                        Else
                            ' Performs the same join as the MDB branch, with each table fully
                            ' qualified in the per-computer database and carrying the timestamp
                            ' prefix.
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name] =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity].[Host Name] And [Share Name]=SecShareName"
                        End If

                    Case "Folders"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' Contents lists folders only, so no security join is needed.
                            If ListOption = "Contents" Then
                                ALStr_From = " From tblFolders Where tblFolders.[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                            Else
                                ' A folder row matches its security rows only when host, share,
                                ' folder path and sub-folder name all agree.
                                ALStr_From = " From tblFolders, tblFolderSecurity Where tblFolders.[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And tblFolders.[Host Name] = tblFolderSecurity.[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                            End If
                        Else
                            If ListOption = "Contents" Then
                                ' This SQL branch names dbo.tblFolders without the timestamp
                                ' prefix, unlike the joined branch below it.
                                ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.tblFolders Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.tblFolders.[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                            Else
                                ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name] =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity].[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                            End If
                        End If
                    Case "Files"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' A file row matches its security rows on host, share, path and file
                            ' name together.
                            ALStr_From = " From tblFiles, tblFileSecurity Where tblFiles.[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And tblFiles.[Host Name] = tblFileSecurity.[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                        Else
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name] =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity].[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                        End If

                    ' Disks, Replication, Data Sources and Scheduled Tasks use bare table names
                    ' whichever back end is active.
                    Case "Disks"
                        ALStr_From = " From tblDrive Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                    Case "Printers"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ALStr_From = " From tblPrinter Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        Else
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter] Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        End If
                    Case "Current Sessions"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ALStr_From = " From tblCurrent Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        Else
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent] Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        End If
                    Case "Replication"
                        ALStr_From = " From tblReplications Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))

                    Case "Open Files"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ALStr_From = " From tblOpenFiles Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        Else
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles] Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        End If
                    Case "Data Sources"
                        ALStr_From = " From tblDSN Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                    Case "Scheduled Tasks"
                        ALStr_From = " From tblScheduledTasks Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                    Case "Others"
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ALStr_From = " From tblOther Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        Else
                            ALStr_From = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther] Where [Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host))
                        End If
                    ' An unrecognised tab yields an empty string, which leaves Query without any
                    ' FROM clause.
                    Case Else
                        ALStr_From = ""
                End Select
            End With
        End Get
    End Property

    ''' <summary>
    ''' Names the tables that the current tab's collection fills. Collect uses them to delete the
    ''' host's old rows and, under SQL, opens Tables(0) for tabs other than Shares, Disks and
    ''' Others. Shares, Disks and Others share the same three tables, which get the timestamp prefix
    ''' only under SQL. Printers also switches on the back end, while Scheduled Tasks, Current
    ''' Sessions, Replication, Open Files and Data Sources always carry the prefix. Folders, Files
    ''' and any unknown tab leave the array as Nothing.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim ASts_Table() As String = Nothing
            With mObj_DataHandler
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Shares", "Disks", "Others"
                        ReDim ASts_Table(2)

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                            ASts_Table(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                            ASts_Table(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther]"
                        Else
                            ASts_Table(0) = "[tblDisk]"
                            ASts_Table(1) = "[tblDiskSecurity]"
                            ASts_Table(2) = "[tblOther]"
                        End If

                    Case "Printers"
                        ReDim ASts_Table(0)

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter]"
                        Else
                            ASts_Table(0) = "[tblPrinter]"
                        End If

                    Case "Scheduled Tasks"
                        ReDim ASts_Table(0)
                        ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblScheduledTasks]"

                    Case "Current Sessions"
                        ReDim ASts_Table(0)
                        ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent]"

                    Case "Replication"
                        ReDim ASts_Table(0)
                        ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblReplications]"

                    Case "Open Files"
                        ReDim ASts_Table(0)
                        ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles]"


                    Case "Data Sources"
                        ReDim ASts_Table(0)
                        ASts_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDSN]"
                End Select

            End With

            ' VB6.CopyArray hands out a copy, so each read returns a separate array.
            Tables = VB6.CopyArray(ASts_Table)
        End Get
    End Property

    ''' <summary>
    ''' The default select list for the current tab. Query uses it whenever no custom field list is
    ''' set, and DefaultQuery always uses it. The Disks entry renames Capacity to [Capacity (MB)] in
    ''' the result.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            With mObj_DataHandler
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Shares"
                        Fields = "[Share Name], [Path], [User Name], [Security], [Maximum Uses], [Comment]"

                    Case "Folders"
                        If ListOption = "Contents" Then
                            Fields = "[Folder Name], [Folder Path]"
                        Else
                            ' This list matches the Folders GROUP BY in ALStr_Order column for
                            ' column, so the grouping covers every selected column.
                            Fields = "[Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                        End If

                    Case "Files"
                        Fields = "[Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To]"

                    Case "Disks"
                        Fields = "[Drive], Capacity As [Capacity (MB)], [Space Used (MB)], [Space Free (MB)]"

                    Case "Printers"
                        Fields = "[Printer Name], [Share Name], [Port Name], [Comment], [Driver Name]"

                    Case "Current Sessions"
                        Fields = "[Client], [User], [Opens], [Time], [Idle Time]"

                    Case "Replication"
                        Fields = "[Type], [Path], [Locks], [Lock Time], [Extent], [Integrity], [Last Update]"

                    Case "Open Files"
                        Fields = "[Open File], [Accessed By],[Locks], [Read], [Write], [Create]"

                    Case "Data Sources"
                        Fields = "[DSN Type], [DSN Name], [Description], [Driver Name], [Driver Version]"

                    Case "Scheduled Tasks"
                        ' The list is split over two lines with the & _ continuation; the first
                        ' half ends in a comma so the two halves join into one list.
                        Fields = "[Task Name], [Application], [Start in], [Run As], [Enabled], [Comments], [Schedule Description], [Next Run Time], [Last Run Time], [Status], [Last Result], [Creator]," & _
                                 "[Delete if not scheduled again],[Start if idle],[Stop if ceases to idle],[Dont start if on batteries],[Stop if going on batteries],[Wake computer to run task]"
                    Case "Others"
                        Fields = "[Resource Name], [Maximum Uses], [Path]"

                    Case Else
                        Fields = ""
                End Select
            End With
        End Get
    End Property

    ''' <summary>
    ''' CollectFolders clears these tables for the host: shares, folders and folder security. The
    ''' prefix is added whichever back end is active.
    ''' </summary>
    Private ReadOnly Property ALSts_FoldTableNames() As String()
        Get
            Dim AOps(2) As String
            AOps(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            AOps(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]"
            AOps(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]"
            ALSts_FoldTableNames = AOps.Clone
        End Get
    End Property
    ''' <summary>
    ''' CollectFiles clears these tables for the host: shares, files and file security. The prefix
    ''' is added whichever back end is active.
    ''' </summary>
    Private ReadOnly Property ALSts_FileTableNames() As String()
        Get
            Dim AOps(2) As String
            AOps(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            AOps(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles]"
            AOps(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]"
            ALSts_FileTableNames = AOps.Clone
        End Get
    End Property

    ''' <summary>
    ''' Gets a custom field list from the shared GetCustom helper; when the result is empty, Query
    ''' falls back to Fields.
    ''' </summary>
    Private ReadOnly Property ALStr_Custom() As String
        Get
            ALStr_Custom = GetCustom(mObj_DataHandler)
        End Get
    End Property

    ''' <summary>
    ''' Gets an extra WHERE condition from GetFilter; Query prefixes it with And when it is not
    ''' empty.
    ''' </summary>
    Private ReadOnly Property ALStr_Filter() As String
        Get
            ALStr_Filter = GetFilter(mObj_DataHandler)
        End Get
    End Property

    ''' <summary>
    ''' Returns the unfiltered, uncustomised select for the tab: Fields plus ALStr_From, with no
    ''' grouping or ordering. The first branch applies only when the stripped tab name is exactly
    ''' "Disk"; it then selects the raw Capacity, SpaceUsed and SpaceFree columns.
    ''' </summary>
    Public ReadOnly Property DefaultQuery() As String
        Get
            With mObj_DataHandler
                If Replace(.GStr_Tab, "Resources-", "") = "Disk" Then
                    DefaultQuery = "Select  [Drive], Capacity, SpaceUsed, SpaceFree" & ALStr_From
                Else
                    DefaultQuery = "Select  " & (Fields) & ALStr_From
                End If
            End With
        End Get
    End Property

    ''' <summary>
    ''' Assembles the full statement in a fixed order: select list, FROM/WHERE, optional filter,
    ''' GROUP BY, ORDER BY. For the Files tab with no custom fields and filter F, the result is
    ''' "Select  &lt;Files fields&gt; From ... Where &lt;host and join conditions&gt; And F GROUP BY
    ''' ... ORDER BY [SNo], [Folder/File Type] DESC".
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            Dim ALStr_FieldList As String
            Dim ALStr_FilterS As String

            ALStr_FieldList = (ALStr_Custom)

            ' A custom field list replaces Fields entirely, but the GROUP BY from ALStr_Order is
            ' still appended, so a custom list on Folders or Files has to fit that grouping.
            If (Len(ALStr_FieldList) = 0) Then ALStr_FieldList = Fields

            ALStr_FilterS = ALStr_Filter
            ' Len of a non-empty string is non-zero, which VB treats as True. An empty filter
            ' leaves ALStr_FilterS empty, so no stray And is added.
            If Len(ALStr_FilterS) Then ALStr_FilterS = " And " & ALStr_FilterS

            Query = "Select  " & ALStr_FieldList & ALStr_From & ALStr_FilterS & ALStr_Order & ALStr_OrderBy
        End Get
    End Property


    ''' <summary>
    ''' True when GetFilter returns any text for the handler; it calls the helper directly, just as
    ''' ALStr_Filter does.
    ''' </summary>
    Public ReadOnly Property IsFiltered() As Boolean
        Get
            IsFiltered = Not (Len(GetFilter(mObj_DataHandler)) = 0)
        End Get
    End Property

    ''' <summary>
    ''' True when GetCustom returns any text, which means Query will not use the default Fields
    ''' list.
    ''' </summary>
    Public ReadOnly Property IsCustomized() As Boolean
        Get
            IsCustomized = Not (Len(GetCustom(mObj_DataHandler)) = 0)
        End Get
    End Property

    ''' <summary>
    ''' Collects the current host's resource data for the tab. It returns False only when the user
    ''' chooses Cancel at the restart prompt; early exits and failed SQL recordset opens return
    ''' True. AStr_Status receives the status string read last. ReportGeneratedDate is passed to the
    ''' status helpers and shown in the refresh prompt. When ABForced is True, the status check is
    ''' skipped and the code goes straight to deleting the host's rows and collecting again.
    ''' </summary>
    Public Function Collect(ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef ReportGeneratedDate As String = "") As Boolean
        Dim ARstSQLConnect, ARstSQLconSec, ARstBlankSQL, ARstErrorSQL, ARstStatusSQL As Object
        Dim ALObj_Connection As Object = Nothing
        Dim ALStr_DB As String
        Dim ALInt_Resp As MsgBoxResult
        Dim ALInt_Count As Short
        Dim ALStr_Domain As String
        Dim ALStr_Password As String
        Dim ALB_OK As Boolean
        Dim bInteractive As Boolean
        ALStr_DB = String.Empty
        bInteractive = False
        Dim ALObj_Out As Object
        Dim ALstr_Status As System.Windows.Forms.DialogResult
        With mObj_DataHandler

            ' Setting ColumnCount to 0 removes every column from the bound grid before new data
            ' arrives.
            If Not (.GGrid Is Nothing) Then .GGrid.ColumnCount = 0

            ' Interactive mode ("Y") decides whether prompts appear; non-interactive runs show no
            ' dialog in this method.
            If .GStr_Interactive = "Y" Then bInteractive = True Else bInteractive = False

            ' Folder and file tabs are matched on their full prefixed names and handled entirely
            ' by their own collectors, which clear different tables and call different ARKInfo
            ' methods.
            If .GStr_Tab = "Resources-Folders" Then
                ALB_OK = CollectFolders(AStr_Status, ABForced, ReportGeneratedDate)
            ElseIf .GStr_Tab = "Resources-Files" Then
                ALB_OK = CollectFiles(AStr_Status, ABForced, ReportGeneratedDate)
            Else
                ALB_OK = True

                ' ALStr_DB names the database that the status helpers read: the MDB name under
                ' Access, or the single SQL database name under SQL Server.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ALStr_DB = .DbName(".")
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ALStr_DB = .SingleSQLDbName(".")
                End If
                ' When the run is not forced, the stored status decides whether to keep, refresh
                ' or abandon the report. Forced runs skip this block and fall into DeleteData.
                If ABForced = False Then


                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        ' Under MDB the status helper gets the resource table name from
                        ' GetTableResName; under SQL it gets the prefixed tblError and tblStatus
                        ' names.
                        AStr_Status = GetReportStatus("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, .GStr_Interactive = "Y", .GetTableResName("."), ReportGeneratedDate)
                    Else
                        AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, .GStr_Interactive = "Y", .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                    End If

                    If AStr_Status = "Error" Then
                        GoTo Es
                    ElseIf AStr_Status = "Done" Then
                        ' The report is done and the run is interactive, so the user is asked
                        ' before the report is discarded. On Yes, the host's rows in every table
                        ' from Tables and its status row for this CollectionKey are deleted, the
                        ' status becomes "Not Collected", and control reaches CreateInfo without
                        ' passing DeleteData. On No, the call ends unchanged. When not
                        ' interactive, this branch does nothing and control still reaches
                        ' CreateInfo, collecting without deleting the existing rows.
                        If .GStr_Interactive = "Y" Then
                            ALstr_Status = Nothing
                            ALstr_Status = MessageBox.Show("The report has been collected on " & ReportGeneratedDate & ". Do you want to refresh the report?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If ALstr_Status = Windows.Forms.DialogResult.Yes Then
                                AStr_Status = "Not Collected"
                                For ALInt_Count = 0 To UBound(Tables)
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        DeleteTableRows(Tables(ALInt_Count), .DbName("."), "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                                    Else
                                        DatabaseModule.ZapSQLTable(Tables(ALInt_Count), .SingleSQLDbName("."), "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                                    End If
                                Next
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                                Else
                                    DatabaseModule.ZapSQLTable(.Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                                End If
                            Else
                                GoTo Es
                            End If
                        End If
                    ElseIf AStr_Status = "Canceled" Then
                        ' Non-interactive runs leave a canceled report as it is and return True.
                        If Not bInteractive Then GoTo Es
                        ' Cancel returns False, No returns True with no change, and Yes clears and
                        ' collects again. Any other response falls through to CreateInfo and
                        ' collects without clearing.
                        ALInt_Resp = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "NTFS Security Manager")
                        If ALInt_Resp = MsgBoxResult.Cancel Then
                            ALB_OK = False
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.No Then
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.Yes Then
                            'Delete Data and Collect Again
                            GoTo DeleteData
                        End If
                    End If
                    GoTo CreateInfo
                End If

' Reached by a forced run or by a Yes answer after a cancel. It removes the host's rows from each
' table in Tables and then its status row for this report, so the status read after collection
' reflects only the new run.
DeleteData:
                For ALInt_Count = 0 To UBound(Tables)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DeleteTableRows(Tables(ALInt_Count), .DbName("."), "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                    Else
                        DatabaseModule.ZapSQLTable(Tables(ALInt_Count), .SingleSQLDbName("."), "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                    End If
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                Else
                    DatabaseModule.ZapSQLTable(.Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
                End If

CreateInfo:
                ' ALObj_Out is typed Object, so every property and method call on the ARKInfo
                ' object is resolved late, at run time.
                ALObj_Out = CreateObject("NTFSManagerSupport.ARKInfo")
                ALObj_Out.bstrInteractive = .GStr_Interactive
                ' GStr_Path is joined directly to the file name, so it must already end with a
                ' path separator.
                ALObj_Out.ErrorLogFileName = .GStr_Path & "NTFSSecurityManagerErrorLog.Log"


                ' Under SQL the collector receives open recordsets instead of a database path.
                ' Each query uses WHERE 1=2, which matches no row, so only the table's column
                ' layout is loaded. All recordsets share ALObj_Connection. A failed open jumps to
                ' Es and returns True, with AStr_Status keeping whatever value it already had.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    Select Case Replace(.GStr_Tab, "Resources-", "")
                        ' Shares, Disks and Others all write to the same three tables, as in
                        ' Tables.
                        Case "Shares", "Disks", "Others"
                            If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLConnect, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblDisk] where 1=2") = False Then GoTo Es

                            If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLconSec, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") = False Then GoTo Es

                            If mGlob.GetSQLRecordSet(ALObj_Connection, ARstBlankSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblOther] where 1=2") = False Then GoTo Es
                            ALObj_Out.rsSQLConnct = ARstSQLConnect
                            ALObj_Out.rsSQLConSec = ARstSQLconSec
                            ALObj_Out.rsShareothers = ARstBlankSQL

                        Case Else
                            ' Every other tab has a single table, so Tables(0) supplies its
                            ' prefixed name.
                            If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLConnect, "NTFSSecurityManager-" & My.Computer.Name, "Select * from " & Tables(0) & " where 1=2") = False Then GoTo Es
                            ALObj_Out.rsSQLConnct = ARstSQLConnect
                    End Select

                    If mGlob.GetSQLRecordSet(ALObj_Connection, ARstStatusSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then GoTo Es
                    If mGlob.GetSQLRecordSet(ALObj_Connection, ARstErrorSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then GoTo Es
                    ALObj_Out.IsMDB = False


                    ALObj_Out.rsStatus = ARstStatusSQL
                    ALObj_Out.rsErrorInfo = ARstErrorSQL
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' Under MDB only the flag is set; the MDB database name reaches the collector
                    ' as the last argument of GetResourceDetails.
                    ALObj_Out.IsMDB = True
                End If
                '
                'Get Domain User UserName and Password
                '
                ALStr_Domain = String.Empty
                ALStr_Password = String.Empty

                ' Looks up credentials for the handler's custom domain. Both strings start empty
                ' before the lookup and are then passed as they stand to GetResourceDetails.
                ADConnectionManager.GetUserNamePasswordForDomain(.GstrCustomDomainName, ALStr_Domain, ALStr_Password)

                ' Runs the collection for the host, tagged with CollectionKey; folder and file
                ' tabs use other ARKInfo methods.
                ALObj_Out.GetResourceDetails(.GStr_Host, ALStr_Domain, ALStr_Password, .CollectionKey(), .DbName("."))
                ' Closes the recordsets and the shared connection only on the SQL path, since only
                ' that path opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseRecordsetEx(ARstSQLConnect)
                    mGlob.CloseRecordsetEx(ARstSQLconSec)
                    mGlob.CloseRecordsetEx(ARstBlankSQL)
                    mGlob.CloseRecordsetEx(ARstStatusSQL)
                    mGlob.CloseRecordsetEx(ARstErrorSQL)
                    mGlob.CloseDBConnectionEx(ALObj_Connection)
                End If
                ' Drops this method's reference to the COM object once collection has returned.
                ALObj_Out = Nothing

                ' Rereads the stored status so the caller gets the outcome of this collection
                ' rather than the result of the earlier check.
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    AStr_Status = GetReportStatus("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, .GetTableResName("."), ReportGeneratedDate)
                Else
                    AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                End If
            End If

        End With
' The common exit for every path, including the GoTo jumps from inside the With block.
Es:
        Return ALB_OK
    End Function

    ''' <summary>
    ''' The folder version of Collect. Unlike Collect, a "Done" report always ends the call with
    ''' True and no prompt. The status is read through GetReportStatusWithTableName with prefixed
    ''' table names for either back end. Clearing uses ALSts_FoldTableNames, and collection passes
    ''' the share list and all folder options to GetFolderDetails.
    ''' </summary>
    Public Function CollectFolders(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGeneratedDate As String) As Boolean
        Dim ARstStatusSQL, ARstErrorSQL, ARstSQLConnect, ARstSQLconSec As Object
        Dim ALObj_Connection As Object = Nothing
        Dim ALStr_DB As String
        Dim ALInt_Resp As MsgBoxResult
        Dim ALInt_Count As Short
        Dim ALObj_Object As Object
        Dim ALB_Ok As Boolean
        Dim bInteractive As Boolean
        ALB_Ok = True
        bInteractive = False
        ALStr_DB = String.Empty

        With mObj_DataHandler
            If Not (.GGrid Is Nothing) Then .GGrid.ColumnCount = 0
            If .GStr_Interactive = "Y" Then bInteractive = True Else bInteractive = False

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ALStr_DB = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ALStr_DB = .SingleSQLDbName(".")
            End If

            If ABForced = False Then
                AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                If AStr_Status = "Error" Then
                    GoTo Es
                ElseIf AStr_Status = "Done" Then
                    GoTo Es
                ElseIf AStr_Status = "Canceled" Then
                    ' The prompt mirrors Collect's: Cancel returns False, No keeps the old data,
                    ' Yes clears and collects again, and any other answer collects without
                    ' clearing. Non-interactive runs exit with True.
                    If .GStr_Interactive = "Y" Then
                        ALInt_Resp = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "NTFS Security Manager")
                        If ALInt_Resp = MsgBoxResult.Cancel Then
                            ALB_Ok = False
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.No Then
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.Yes Then
                            'Delete Data and Collect Again
                            GoTo DeleteData
                        End If
                    Else
                        GoTo Es
                    End If
                End If
                GoTo CreateInfo
            End If

' Deletes the host's rows from the prefixed shares, folders and folder security tables in
' ALStr_DB, then deletes its status row for this CollectionKey.
DeleteData:
            For ALInt_Count = 0 To UBound(ALSts_FoldTableNames)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DeleteTableRows(ALSts_FoldTableNames(ALInt_Count), ALStr_DB, "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                Else
                    DatabaseModule.ZapSQLTable(ALSts_FoldTableNames(ALInt_Count), ALStr_DB, "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                End If
            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
            Else
                DatabaseModule.ZapSQLTable("[" & .Gstr_TableTimeStamp & "tblStatus]", ALStr_DB, "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
            End If

CreateInfo:
            ALObj_Object = CreateObject("NTFSManagerSupport.ARKInfo")
            ALObj_Object.bstrInteractive = .GStr_Interactive
            ALObj_Object.ErrorLogFileName = .GStr_Path & "NTFSSecurityManagerErrorLog.Log"
            ' Opens the same schema-only recordsets as Collect, for the folder and folder security
            ' tables plus status and error; a failed open returns True.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLConnect, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblFolders] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLconSec, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblFolderSecurity] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstStatusSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstErrorSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then GoTo Es
                ALObj_Object.IsMDB = False
                ALObj_Object.rsSQLConnct = ARstSQLConnect
                ALObj_Object.rsSQLConSec = ARstSQLconSec
                ALObj_Object.rsStatus = ARstStatusSQL
                ALObj_Object.rsErrorInfo = ARstErrorSQL
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ALObj_Object.IsMDB = True
            End If

            ' ListOption and ListWhat reach the collector only through this call; ListOption also
            ' changes the Folders query built by Fields and ALStr_From.
            ALObj_Object.GetFolderDetails(.GStr_Host, .CollectionKey(), ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel, HideIdenticalPermissions, .DbName("."))

            ALObj_Object = Nothing

            ' Rereads the status after collection so the caller sees this run's outcome.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, .Gstr_TableTimeStamp & "tblError", .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)

        End With
Es:
        Return ALB_Ok
    End Function

    ''' <summary>
    ''' The file version of CollectFolders, with the same status handling. It clears
    ''' ALSts_FileTableNames and calls GetFileDetails, which receives the share list, enumeration,
    ''' depth and hide options but not ListOption or ListWhat.
    ''' </summary>
    Public Function CollectFiles(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGenerated As String) As Boolean
        Dim ARstSQLConnect, ARstStatusSQL, ARstErrorSQL, ARstSQLconSec As Object
        Dim ALObj_Connection As Object = Nothing
        Dim ALStr_DB As String
        Dim ALInt_Resp As MsgBoxResult
        Dim ALInt_Count As Short
        Dim ALObj_Object As Object
        Dim ALB_OK As Boolean
        Dim bInteractive As Boolean
        ALStr_DB = String.Empty
        bInteractive = False
        With mObj_DataHandler
            If Not (.GGrid Is Nothing) Then .GGrid.ColumnCount = 0
            ALB_OK = True
            If .GStr_Interactive = "Y" Then bInteractive = True Else bInteractive = False

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ALStr_DB = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ALStr_DB = .SingleSQLDbName(".")
            End If
            If ABForced = False Then
                AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, Me.mObj_DataHandler.Gstr_TableTimeStamp & "tblError", Me.mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
                If AStr_Status = "Error" Then
                    GoTo Es
                ElseIf AStr_Status = "Done" Then
                    GoTo Es
                ElseIf AStr_Status = "Canceled" Then
                    If Me.mObj_DataHandler.GStr_Interactive = "Y" Then
                        ALInt_Resp = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, "NTFS Security Manager")
                        If ALInt_Resp = MsgBoxResult.Cancel Then
                            ALB_OK = False
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.No Then
                            GoTo Es
                        ElseIf ALInt_Resp = MsgBoxResult.Yes Then
                            'Delete Data and Collect Again
                            GoTo DeleteData
                        End If
                    Else
                        GoTo Es
                    End If
                End If
                GoTo CreateInfo
            End If

DeleteData:
            ' Under MDB this clears tables in .DbName("."), which is the same value ALStr_DB holds
            ' on that back end.
            For ALInt_Count = 0 To UBound(ALSts_FileTableNames)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DeleteTableRows(ALSts_FileTableNames(ALInt_Count), .DbName("."), "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                Else
                    DatabaseModule.ZapSQLTable(ALSts_FileTableNames(ALInt_Count), ALStr_DB, "[Host Name]=" & DatabaseModule.Quotes(("\\" & .GStr_Host)))
                End If
            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
            Else
                DatabaseModule.ZapSQLTable("[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]", ALStr_DB, "Src=" & DatabaseModule.Quotes(("\\" & .GStr_Host)) & " And ReportName=" & DatabaseModule.Quotes(.CollectionKey))
            End If

CreateInfo:
            ALObj_Object = CreateObject("NTFSManagerSupport.ARKInfo")
            ALObj_Object.bstrInteractive = .GStr_Interactive
            ALObj_Object.ErrorLogFileName = .GStr_Path & "NTFSSecurityManagerErrorLog.Log"

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' These are schema-only recordsets for the file and file security tables plus
                ' status and error; any failed open exits with True.
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLConnect, "NTFSSecurityManager-" & My.Computer.Name, "Select * from  [" & .Gstr_TableTimeStamp & "tblFiles] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstSQLconSec, "NTFSSecurityManager-" & My.Computer.Name, "Select * from  [" & .Gstr_TableTimeStamp & "tblFileSecurity] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstStatusSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from  [" & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then GoTo Es
                If mGlob.GetSQLRecordSet(ALObj_Connection, ARstErrorSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from  [" & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then GoTo Es

                ALObj_Object.IsMDB = False
                ALObj_Object.rsSQLConnct = ARstSQLConnect
                ALObj_Object.rsSQLConSec = ARstSQLconSec
                ALObj_Object.rsStatus = ARstStatusSQL
                ALObj_Object.rsErrorInfo = ARstErrorSQL
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ALObj_Object.IsMDB = True
            End If

            ' Runs file collection for the host under this CollectionKey, writing to the
            ' recordsets or to the MDB named last.
            ALObj_Object.GetFileDetails(.GStr_Host, .CollectionKey(), ListOfShares, Enumerate, SubFolderLevel, HideIdenticalPermissions, .DbName("."))

            ALObj_Object = Nothing

            ' Rereads the status after collection so the caller sees this run's outcome.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey(), ALStr_DB, bInteractive, Me.mObj_DataHandler.Gstr_TableTimeStamp & "tblError", Me.mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
        End With

' The shared exit; ALB_OK is False only after a Cancel answer at the restart prompt.
Es:
        Return ALB_OK
    End Function
End Class
