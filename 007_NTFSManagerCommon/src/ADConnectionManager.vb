' Holds, in shared fields, the settings and UI targets that Active Directory domain enumeration
' and connection work needs, and starts that work through one shared ProcessStatusUpdater. Each
' Show method first copies its arguments into the shared fields and then calls StartProcess with
' an id string. Since only that id is passed on, the fields must be set before the call.
' GetDomainsAD reads domain names from tblADDomains, in an Access file or a SQL Server database
' chosen by BackEndDatabase, and adds them as TreeView nodes. LoadADDomainList_temp fills that
' same table from the WinNT provider's domain list.
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI

Partial Public Class ADConnectionManager
#Region " Variables "
    ''' <summary>
    ''' Backing field for isCancelled. It is shared, so one flag covers every operation in the
    ''' process and stays set until something clears it.
    ''' </summary>
    Private Shared _isCancelled As Boolean
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-ADConnectionManager"
    ''' <summary>
    ''' Single shared updater used by every Show method. All of them call StartProcess on this
    ''' instance, and WithEvents lets this class handle its events.
    ''' </summary>
    Private Shared WithEvents processupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Id of the most recently requested process. ShowProcessStatus and the enumeration starters
    ''' overwrite it, while ShowStatus leaves the previous value in place.
    ''' </summary>
    Private Shared _CommonEventid As String = String.Empty
    Private Shared _CommonGrid As DataGridView
    Private Shared _UserName As String = String.Empty
    Private Shared _Password As String = String.Empty
    ''' <summary>
    ''' Kept separately from _IsLocalBinding. The two are independent flags, and setting one never
    ''' changes the other.
    ''' </summary>
    Private Shared _LocalBinding As Boolean = False
    Private Shared _ATree As TreeView
    Private Shared _ReferenceCombo As ComboBox
    Private Shared _ANodeDomain As TreeNode
    Private Shared _ANodeDomainName As String
    Private Shared _ABWithSelectedPicture As Boolean
    Private Shared _AStr_SelPict As String
    Private Shared _AStr_DomainName As String
    Private Shared _ABWithRoot As Boolean
    Private Shared _BuiltDomainName As String = String.Empty
    Private Shared _CurrentTools As String = String.Empty
    ''' <summary>
    ''' Holds whatever dictionary reference the caller passed to ShowStatusForAllDomains, not a
    ''' copy, so later changes by either side are seen by both.
    ''' </summary>
    Private Shared _DomainMachines As Dictionary(Of String, String)
    Private Shared _BuiltServerName As String = String.Empty
    Private Shared _DomainTree As New TreeView
    Private Shared _OnlyDomains As Boolean = False
    Private Shared _DomainWithRoot As Boolean = False
    Private Shared _DomainSelPict As String = String.Empty
    Private Shared _DomainForced As Boolean = False
    ''' <summary>
    ''' The forest and non-forest connection tables share the DataTable name "Profile Details". They
    ''' are separate objects and can be replaced through their properties.
    ''' </summary>
    Private Shared _ForestConnectionTable As New DataTable("Profile Details")
    Private Shared _ConnectionTable As New DataTable("Profile Details")
    Private Shared _TempProfileTable As New DataTable("ProfileTable")
    Private Shared _ForestTempProfileTable As New DataTable("ProfileTable")
    ''' <summary>
    ''' Compared against DatabaseOption.MDB and DatabaseOption.SQL in the data methods. Any other
    ''' value leaves no connection open, and cleanup then takes the SQL (Ex) branch.
    ''' </summary>
    Private Shared _CurrentBackEnd As Integer = 0
    Private Shared _SQLServerName As String = String.Empty
    Private Shared _SQLServerUserName As String = String.Empty
    Private Shared _CurrentAuthMode As Integer = 0
    Private Shared _SQLServerUserPassword As String = String.Empty
    Private Shared _ForestEnumUserName As String = String.Empty
    Private Shared _ForestEnumPassword As String = String.Empty
    Private Shared _ServerEnumUserName As String = String.Empty
    Private Shared _ServerEnumPassword As String = String.Empty
    Private Shared _IsLocalBinding As Boolean = False
#End Region

    ''' <summary>
    ''' Platform invoke into mpr.dll. Auto lets the runtime pick the ANSI or Unicode export to match
    ''' the platform's string handling.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

#Region "Properties"
    ''' <summary>
    ''' Independent of LocalBinding, with its own backing field.
    ''' </summary>
    Public Shared Property IsLocalBinding() As Boolean
        Get
            Return _IsLocalBinding
        End Get
        Set(ByVal value As Boolean)
            _IsLocalBinding = value
        End Set
    End Property
    Public Shared Property ServerEnumUserName() As String
        Get
            Return _ServerEnumUserName
        End Get
        Set(ByVal value As String)
            _ServerEnumUserName = value
        End Set
    End Property
    Public Shared Property ServerEnumPassword() As String
        Get
            Return _ServerEnumPassword
        End Get
        Set(ByVal value As String)
            _ServerEnumPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Has no storage of its own. It reads and writes mGlob.iEnumerationMode, so a change here is
    ''' seen by all code that uses mGlob.
    ''' </summary>
    Public Shared Property EnumerationMode() As Integer
        Get
            Return mGlob.iEnumerationMode
        End Get
        Set(ByVal value As Integer)
            mGlob.iEnumerationMode = value
        End Set
    End Property
    ''' <summary>
    ''' Forwards to mGlob.iLastlogonFilterDate, like EnumerationMode, instead of keeping a local
    ''' copy.
    ''' </summary>
    Public Shared Property LastlogonFilterDate() As Integer
        Get
            Return mGlob.iLastlogonFilterDate
        End Get
        Set(ByVal value As Integer)
            mGlob.iLastlogonFilterDate = value
        End Set
    End Property
    ''' <summary>
    ''' Forwards to mGlob.blnIncludeLastlogonFilterDate, so this flag and the date above live
    ''' together in mGlob.
    ''' </summary>
    Public Shared Property IncludeLastlogonFilterDate() As Boolean
        Get
            Return mGlob.blnIncludeLastlogonFilterDate
        End Get
        Set(ByVal value As Boolean)
            mGlob.blnIncludeLastlogonFilterDate = value
        End Set
    End Property
    Public Shared Property ForestEnumUserName() As String
        Get
            Return _ForestEnumUserName
        End Get
        Set(ByVal value As String)
            _ForestEnumUserName = value
        End Set
    End Property
    Public Shared Property ForestEnumPassword() As String
        Get
            Return _ForestEnumPassword
        End Get
        Set(ByVal value As String)
            _ForestEnumPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Selects the storage path in GetDomainsAD and LoadADDomainList_temp. Only DatabaseOption.MDB
    ''' and DatabaseOption.SQL lead to a connection.
    ''' </summary>
    Public Shared Property BackEndDatabase() As Integer
        Get
            Return _CurrentBackEnd
        End Get
        Set(ByVal value As Integer)
            _CurrentBackEnd = value
        End Set
    End Property
    Public Shared Property SQLServerName() As String
        Get
            Return _SQLServerName
        End Get
        Set(ByVal value As String)
            _SQLServerName = value
        End Set
    End Property
    Public Shared Property SQLServerUserPassword() As String
        Get
            Return _SQLServerUserPassword
        End Get
        Set(ByVal value As String)
            _SQLServerUserPassword = value
        End Set
    End Property
    Public Shared Property SQLServerUserName() As String
        Get
            Return _SQLServerUserName
        End Get
        Set(ByVal value As String)
            _SQLServerUserName = value
        End Set
    End Property
    Public Shared Property CurrentAuthMode() As Integer
        Get
            Return _CurrentAuthMode
        End Get
        Set(ByVal value As Integer)
            _CurrentAuthMode = value
        End Set
    End Property
    Public Shared Property ForestConnectionTable() As DataTable
        Get
            Return _ForestConnectionTable
        End Get
        Set(ByVal value As DataTable)
            _ForestConnectionTable = value
        End Set
    End Property
    Public Shared Property ForestTempProfileTable() As DataTable
        Get
            Return _ForestTempProfileTable
        End Get
        Set(ByVal value As DataTable)
            _ForestTempProfileTable = value
        End Set
    End Property
    Public Shared Property ConnectionTable() As DataTable
        Get
            Return _ConnectionTable

        End Get
        Set(ByVal value As DataTable)
            _ConnectionTable = value
        End Set
    End Property
    Public Shared Property TempProfileTable() As DataTable
        Get
            Return _TempProfileTable
        End Get
        Set(ByVal value As DataTable)
            _TempProfileTable = value
        End Set
    End Property

    Public Shared Property DomainForced() As Boolean
        Get
            Return _DomainForced
        End Get
        Set(ByVal value As Boolean)
            _DomainForced = value
        End Set
    End Property
    Public Shared Property DomainWithRoot() As Boolean
        Get
            Return _DomainWithRoot
        End Get
        Set(ByVal value As Boolean)
            _DomainWithRoot = value
        End Set
    End Property
    Public Shared Property DomainSelPict() As String
        Get
            Return _DomainSelPict
        End Get
        Set(ByVal value As String)
            _DomainSelPict = value
        End Set
    End Property
    Public Shared Property OnlyDomains() As Boolean
        Get
            Return _OnlyDomains
        End Get
        Set(ByVal value As Boolean)
            _OnlyDomains = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a TreeView created with the class. The setter can replace it with another
    ''' instance.
    ''' </summary>
    Public Shared Property DomainTree() As TreeView
        Get
            Return _DomainTree
        End Get
        Set(ByVal value As TreeView)
            _DomainTree = value
        End Set
    End Property
    Public Shared Property BuiltServerName() As String
        Get
            Return _BuiltServerName
        End Get
        Set(ByVal value As String)
            _BuiltServerName = value
        End Set
    End Property

    ''' <summary>Defines whether the operation is cancelled.</summary>
    Public Shared Property isCancelled() As Boolean
        Get
            Return _isCancelled
        End Get
        Set(ByVal value As Boolean)
            _isCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' May be Nothing until ShowStatusForAllDomains or this setter assigns a dictionary.
    ''' </summary>
    Public Shared Property DomainMachines() As Dictionary(Of String, String)
        Get
            Return _DomainMachines
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _DomainMachines = value
        End Set
    End Property
    Public Shared Property BuiltDomainName() As String
        Get
            Return _BuiltDomainName
        End Get
        Set(ByVal value As String)
            _BuiltDomainName = value
        End Set
    End Property
    Public Shared Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Shared Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    ''' <summary>
    ''' Set by both enumeration starters from their blLocalBinding argument. It is separate from
    ''' IsLocalBinding.
    ''' </summary>
    Public Shared Property LocalBinding() As Boolean
        Get
            Return _LocalBinding
        End Get
        Set(ByVal value As Boolean)
            _LocalBinding = value
        End Set
    End Property

    Public Shared Property ATree() As TreeView
        Get
            Return _ATree
        End Get
        Set(ByVal value As TreeView)
            _ATree = value
        End Set
    End Property

    Public Shared Property ReferenceCombo() As ComboBox
        Get
            Return _ReferenceCombo
        End Get
        Set(ByVal value As ComboBox)
            _ReferenceCombo = value
        End Set
    End Property

    Public Shared Property ANodeDomainName() As String
        Get
            Return _ANodeDomainName
        End Get
        Set(ByVal value As String)
            _ANodeDomainName = value
        End Set
    End Property

    Public Shared Property ANodeDomain() As TreeNode
        Get
            Return _ANodeDomain
        End Get
        Set(ByVal value As TreeNode)
            _ANodeDomain = value
        End Set
    End Property
    Public Shared Property ABWithSelectedPicture() As Boolean
        Get
            Return _ABWithSelectedPicture
        End Get
        Set(ByVal value As Boolean)
            _ABWithSelectedPicture = value
        End Set
    End Property
    Public Shared Property AStr_SelPict() As String
        Get
            Return _AStr_SelPict
        End Get
        Set(ByVal value As String)
            _AStr_SelPict = value
        End Set
    End Property

    Public Shared Property AStr_DomainName() As String
        Get
            Return _AStr_DomainName
        End Get
        Set(ByVal value As String)
            _AStr_DomainName = value
        End Set
    End Property

    Public Shared Property ABWithRoot() As Boolean
        Get
            Return _ABWithRoot
        End Get
        Set(ByVal value As Boolean)
            _ABWithRoot = value
        End Set
    End Property

    Public Shared Property CommonGrid() As DataGridView
        Get
            Return _CommonGrid
        End Get
        Set(ByVal value As DataGridView)
            _CommonGrid = value
        End Set
    End Property

    Public Shared Property CommonEventid() As String
        Get
            Return _CommonEventid
        End Get
        Set(ByVal value As String)
            _CommonEventid = value
        End Set
    End Property
#End Region

#Region " Update Process Icon "

    ''' <summary>
    ''' Records the id and target grid, then starts the process with that id. The grid reference is
    ''' stored, so later work refers to the caller's own grid. Any exception is written to the log
    ''' and not rethrown, and VB fills the Err object from the caught exception.
    ''' </summary>
    Public Shared Sub ShowProcessStatus(ByVal id As String, ByRef dgGrid As DataGridView)
        Try
            CommonEventid = id
            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, id, Nothing)
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowProcessStatus")
        End Try
    End Sub

    ''' <summary>
    ''' CreateCells builds one cell per column of ContentGrid from the column templates and fills
    ''' them from values in order, so values must match the grid's column order. On failure the row
    ''' is not added and the error is only logged.
    ''' </summary>
    Public Shared Sub AddRow(ByVal ContentGrid As DataGridView, ByVal values As Object())
        Try
            Dim contentRow As New DataGridViewRow
            contentRow.CreateCells(ContentGrid, values)
            ContentGrid.Rows.Add(contentRow)
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the fixed id "LoadExistingConnections" and does not update CommonEventid, which keeps
    ''' whatever an earlier call stored.
    ''' </summary>
    Public Shared Sub ShowStatus(ByRef dgGrid As DataGridView)
        Try

            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, "LoadExistingConnections", Nothing)
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Every argument is copied into a shared property before StartProcess runs with the fixed id
    ''' "enumerate". The ByRef parameters are only read here. Omitting the optional ones stores an
    ''' empty domain name and ABWithRoot = True.
    ''' </summary>
    Public Shared Sub ShowStatusEnumeration(ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef trATree As TreeView, ByRef tnANodeDomain As TreeNode, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        Try
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ATree = trATree
            ANodeDomain = tnANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            processupdater.StartProcess(Nothing, "enumerate", Nothing)

        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumeration")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ShowStatusEnumeration, but it targets a ComboBox and a domain name string
    ''' instead of a tree and node, and starts the "enumerateCombo" id. A second call made before
    ''' the first finishes replaces all of these shared values.
    ''' </summary>
    Public Shared Sub ShowStatusEnumerationCombo(ByVal strDCName As String, ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef cboRefenceCombo As ComboBox, ByRef strANodeDomain As String, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        Try
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ReferenceCombo = cboRefenceCombo
            ANodeDomainName = strANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            processupdater.StartProcess(Nothing, "enumerateCombo", Nothing)

        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumerationCombo")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the backing field directly, so the caller's dictionary object is the one shared with
    ''' the "AllDomains" process.
    ''' </summary>
    Public Shared Sub ShowStatusForAllDomains(ByVal strDomainName As String, ByRef dctMachines As Dictionary(Of String, String))
        Try
            BuiltDomainName = strDomainName
            _DomainMachines = dctMachines
            processupdater.StartProcess(Nothing, "AllDomains", Nothing)
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForAllDomains")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the domain and credentials in shared fields before starting "BIND". They stay in
    ''' memory after the call until overwritten.
    ''' </summary>
    Public Shared Sub ShowBinding(ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String)
        Try
            _BuiltDomainName = strDomainName
            UserName = strUserName
            Password = strPassword
            processupdater.StartProcess(Nothing, "BIND", Nothing)
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowBinding")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Fills ATree with domain nodes read from tblADDomains and returns True once loading begins.
    ''' Errors jump to L1, are logged, and resume at L0 for cleanup. An error raised after
    ''' GetDomainsAD is set to True therefore still returns True, while one raised before it returns
    ''' False. ABWithRoot = True needs ATree to already have a root node at index 0.
    ''' </summary>
    Public Shared Function GetDomainsAD(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo L1
        Dim AT2Domain As TreeNode = New TreeNode
        Dim adoConn As Object = Nothing
        Dim adoRS As Object = Nothing
        GetDomainsAD = False
        Dim recOpen As Boolean = False
        Dim strDatabase As Object = String.Empty
        ' A forced refresh clears the stored domain and server tables first, so the list is
        ' rebuilt instead of merged with old rows.
        If ABForced Then
            If BackEndDatabase = DatabaseOption.MDB Then
                mGlob.Zap("tblADDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                ' SQL table names carry the "MainDB" prefix, matching the name built from
                ' strDatabase below.
                mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
            End If

        End If

        If BackEndDatabase = DatabaseOption.SQL Then
            ' Builds SQL table names by prefixing. For example, "[" & "MainDB" & "tblADDomains]"
            ' gives "[MainDBtblADDomains]", the same table cleared above.
            strDatabase = "MainDB"
        End If

        ' Only calls that pass the "greencomputer" picture record the refresh time in
        ' mGlob.TreeLastRefreshed.
        If AStr_SelPict = "greencomputer" Then
            mGlob.TreeLastRefreshed = Now
        End If

        ' Set before LoadADDomainList is called, so any failure from that point on is logged but
        ' does not change the result to False.
        GetDomainsAD = True
        LoadADDomainList()
        If BackEndDatabase = DatabaseOption.MDB Then
            ' For the Access path the ADO objects are created here through COM late binding. For
            ' SQL, adoConn is handed to OpenDBConnectionEx instead.
            adoConn = CreateObject("ADODB.Connection")
            adoRS = CreateObject("ADODB.Recordset")
            recOpen = mGlob.OpenConnection(adoConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
        ElseIf BackEndDatabase = DatabaseOption.SQL Then
            recOpen = mGlob.OpenDBConnectionEx(adoConn, "NTFSSecurityManager-" & My.Computer.Name)
        End If

        If recOpen = True Then
            Dim recFound = False
            If BackEndDatabase = DatabaseOption.MDB Then
                ' "distinct" collapses identical rows, so a domain stored twice is read once.
                recFound = mGlob.OpenRecordSet(adoRS, "Select distinct * from tblADDomains", adoConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                recFound = mGlob.OpenRecordsetEx(adoConn, adoRS, "Select distinct * from [" & strDatabase & "tblADDomains]")
            End If

            If recFound Then
                While Not adoRS.EOF
                    Dim strKey As String = adoRS("Domain Name").Value
                    ' On frmChooseComputers, domain nodes are keyed "D" plus the name when
                    ' computers are listed too. For domain "CORP" the lookup key becomes "DCORP".
                    ' FindForm returns Nothing when the tree is not on a form, which raises an
                    ' error that ends in L1.
                    If Not ABOnlyDomains AndAlso ATree.FindForm.Name = "frmChooseComputers" Then strKey = "D" & strKey
                    If ABWithRoot Then
                        ' The node key is looked up first, so a domain already in the tree is not
                        ' added a second time.
                        If Not ATree.Nodes(0).Nodes.ContainsKey(strKey) Then
                            ' The new node is first keyed by the plain name. The renaming below
                            ' brings it in line with strKey, so a later call finds "DCORP" and
                            ' reuses the node instead of adding another.
                            AT2Domain = ATree.Nodes(0).Nodes.Add(adoRS("Domain Name").Value, adoRS("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            AT2Domain = ATree.Nodes(0).Nodes(strKey)
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(strKey) Then
                            AT2Domain = ATree.Nodes.Add(adoRS("Domain Name").Value, adoRS("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            AT2Domain = ATree.Nodes(strKey)
                        End If
                    End If
                    ' When computers are wanted, each domain gets one "Searching computers..."
                    ' child with the "torch" image. The ContainsKey check stops repeated calls
                    ' from stacking several placeholders.
                    If Not ABOnlyDomains Then
                        If Not AT2Domain.Nodes.ContainsKey("Searching computers...") Then
                            AT2Domain.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        If ATree.FindForm.Name = "frmChooseComputers" Then
                            ' TreeNode.Name is the key that ContainsKey and the Nodes(key) indexer
                            ' use, so this rename is what makes the "D" lookup above match on
                            ' later calls.
                            AT2Domain.Name = "D" & AT2Domain.Text
                        End If
                    Else
                        ' In domain-only mode the key equals the displayed text, which matches
                        ' strKey because no prefix is added in that mode.
                        AT2Domain.Name = AT2Domain.Text
                    End If
                    adoRS.MoveNext()
                End While
            End If
        End If

' Reached after normal completion and, through Resume L0, after an error, so the recordset and
' connection are closed on both paths.
L0:
        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseRecordset(adoRS, True)
        Else
            mGlob.CloseRecordsetEx(adoRS)
        End If
        If BackEndDatabase = DatabaseOption.MDB Then
            mGlob.CloseConnection(adoConn)
        Else
            mGlob.CloseDBConnectionEx(adoConn)
        End If
        ' Stops execution from falling through into the error handler after cleanup.
        Exit Function

L1:
        ' Logs under a module label of its own rather than MODULE_NAME, so these log entries are
        ' grouped under that label.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsAD")
        Resume L0
    End Function

    ''' <summary>
    ''' Appends one row to tblADDomains for each Domain-class child of the WinNT root. It does not
    ''' clear the table first, so repeated runs add the same names again, and the distinct read in
    ''' GetDomainsAD hides those repeats. Errors are logged and both database objects are passed to
    ''' CloseReportDbObjects.
    ''' </summary>
    Public Shared Sub LoadADDomainList_temp()
        Dim de As New DirectoryEntry
        Dim adoConn As Object = Nothing, adoRS As Object = Nothing
        Dim recOpen As Boolean = False, blnOpenRecords As Boolean = False
        Try
            If BackEndDatabase = DatabaseOption.MDB Then

                adoConn = CreateObject("ADODB.Connection")
                adoRS = CreateObject("ADODB.Recordset")
                recOpen = mGlob.OpenConnection(adoConn, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ElseIf BackEndDatabase = DatabaseOption.SQL Then
                recOpen = mGlob.OpenDBConnectionEx(adoConn, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If recOpen = True Then
                If BackEndDatabase = DatabaseOption.MDB Then
                    ' "where 1=2" matches no rows. It opens an empty, updatable recordset that
                    ' carries the table's columns, ready for AddNew.
                    blnOpenRecords = mGlob.OpenRecordSet(adoRS, "select * from [tblADDomains] where 1=2", adoConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf BackEndDatabase = DatabaseOption.SQL Then
                    blnOpenRecords = mGlob.OpenRecordsetEx(adoConn, adoRS, "select * from [MainDBtblADDomains] where 1=2")
                End If

                If blnOpenRecords = True Then
                    ' Binding to "WinNT:" lists the domains and workgroups the WinNT provider can
                    ' see as children of its root.
                    de.Path = "WinNT:"
                    For Each deChild As DirectoryEntry In de.Children
                        ' Children of other schema classes are skipped, and domains with empty
                        ' names are not stored.
                        If deChild.SchemaClassName = "Domain" Then
                            If Not String.IsNullOrEmpty(deChild.Name) Then
                                adoRS.Addnew()
                                adoRS("Domain Name") = deChild.Name
                                adoRS.Update()
                            End If
                        End If
                        ' Each child entry is disposed inside the loop, so its directory resources
                        ' are released as enumeration continues and not kept until the end.
                        deChild.Dispose()
                    Next
                End If


                ' The recordset is closed only when the connection opened. Otherwise adoRS was
                ' never used for records.
                If BackEndDatabase = DatabaseOption.MDB Then
                    mGlob.CloseRecordset(adoRS, True)
                Else
                    mGlob.CloseRecordsetEx(adoRS)
                End If

            End If
            ' Runs even when recOpen is False. With BackEndDatabase set to neither MDB nor SQL,
            ' the Ex close receives a connection that was never opened.
            If BackEndDatabase = DatabaseOption.MDB Then
                mGlob.CloseConnection(adoConn)
            Else
                mGlob.CloseDBConnectionEx(adoConn)
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainList_temp")
            CloseReportDbObjects(adoConn, adoRS)
        Finally
            ' The root DirectoryEntry is disposed on both the success and the error path. The
            ' locals are then cleared, which ends this method's use of the COM objects.
            de.Dispose()
            If adoConn IsNot Nothing Then
                adoConn = Nothing
            End If
            If adoRS IsNot Nothing Then
                adoRS = Nothing
            End If
        End Try
    End Sub
End Class
