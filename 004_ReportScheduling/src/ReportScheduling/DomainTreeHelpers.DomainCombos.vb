' Helpers that move a DataGridView selection down one row, copy a grid row into a ListView, and
' fill ComboBoxes with domain or computer names. The fill routines choose a path from
' ADConnectionManager.EnumerationMode. On the browser-service path, HasData first checks whether
' the cached table in the MDB list file or the SQL store already has rows. The late-bound
' enumeration object runs only when it has none, and the cached table is then read into the combo.
' Each Fill routine sets Processing and a wait cursor around the work and calls
' LockWindowUpdate(0) before restoring the default cursor; combo items are appended without
' clearing, skipping names already present.
Imports System.Reflection
Imports System.Resources
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Collections
Imports VB = Microsoft.VisualBasic
Imports NTFSManagerCommon
Imports NTFSManagerCommon.BulkConversion

Namespace ReportScheduling

    Partial Module DomainTreeHelpers


        ''' <summary>
        ''' Moves the grid's row selection one row down: every selected row is cleared and only the
        ''' row after the anchor row is selected. Exceptions are caught and logged through
        ''' mGlob.WriteToLog with Err.Number and Err.Description, so callers never see them.
        ''' </summary>
        Public Function MoveToNextElement(ByRef grd As DataGridView) As Boolean
            Dim iNextRowToBeSelected As Integer
            Dim iSelectedRows As ArrayList = New ArrayList
            Dim lCount As Long
            Dim ilCurrentRow As Object
            Dim iCurrentRow As Integer

            Try
                ' With no selected rows the grid is left unchanged.
                If grd.SelectedRows.Count > 0 Then
                    If grd.SelectedRows.Count = 1 Then
                        ' This loop runs once, recording the single selected index and deselecting
                        ' it. Example: with 5 rows and row 3 selected, row 4 ends up selected;
                        ' with row 4 (the last) selected, index 5 fails the bound test and no row
                        ' stays selected.
                        For lCount = 0 To grd.SelectedRows.Count - 1
                            iNextRowToBeSelected = grd.SelectedRows.Item(lCount).Index
                            grd.Rows(iNextRowToBeSelected).Selected = False
                        Next
                        If iNextRowToBeSelected + 1 < grd.Rows.Count Then
                            grd.Rows(iNextRowToBeSelected + 1).Selected = True
                        End If
                    Else
                        ' The anchor is whichever row SelectedRows lists first, which depends on
                        ' selection order rather than row position, so the new selection lands one
                        ' row below that entry.
                        If grd.SelectedRows.Count > 1 Then
                            ' Multi select is enabled
                            iNextRowToBeSelected = grd.SelectedRows.Item(0).Index
                        End If

                        ' Indices are copied into iSelectedRows before any row is deselected,
                        ' because clearing Selected removes rows from SelectedRows and would shift
                        ' the collection while it is being walked.
                        For lCount = 0 To grd.SelectedRows.Count - 1
                            ilCurrentRow = grd.SelectedRows.Item(lCount).Index
                            iSelectedRows.Add(ilCurrentRow)
                        Next lCount

                        ' For Each converts each boxed index back to Integer for the Rows lookup.
                        For Each iCurrentRow In iSelectedRows
                            grd.Rows(iCurrentRow).Selected = False
                        Next

                        If iNextRowToBeSelected + 1 < grd.Rows.Count Then
                            grd.Rows(iNextRowToBeSelected + 1).Selected = True
                        End If
                        ' Only the multi-row branch forces a repaint.
                        grd.Refresh()
                    End If
                End If
            Catch objException As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "MoveToNextElement")
            End Try
        End Function

        ' ########################################################################## 
        ' ROUTINE          Public Sub AddSelectedRowsToListView(ByRef objlistview As ListView,ByRef row As DataGridViewRow )
        ' DESCRIPTION      This routine is used to add the selected item to the listview
        ' NOTES
        ' ARGUMENTS        By Reference                          1) ListView objlistview
        '                  By Reference                          2) DataGridViewRow row : current row of the DataGridView
        ' MODIFICATIONS
        ' PARAMETERS       (IN: Arguments) --> (OUT: Returns)
        ' RETURNS          Public Sub [Nothing]
        ' ########################################################################## 
        Public Sub AddSelectedRowsToListView(ByRef objlistview As ListView, ByRef row As DataGridViewRow)

            Dim LVItem As ListViewItem
            ' Cell 0 supplies both the item key and its text, with an empty image key. A cell
            ' whose Value is Nothing makes ToString throw, and nothing here catches it, so the
            ' exception reaches the caller.
            LVItem = objlistview.Items.Add(row.Cells.Item(0).Value.ToString, row.Cells.Item(0).Value.ToString, "")

            ' A newly added ListViewItem holds one subitem (its own text), so the Else branch is
            ' the normal path.
            If LVItem.SubItems.Count > 1 Then
                LVItem.SubItems(0).Text = row.Cells.Item(1).Value.ToString()
                LVItem.SubItems(0).Tag = row.Cells.Item(2).Value.ToString()
            Else
                Dim objaddgroupsubitem As New ListViewItem.ListViewSubItem()
                objaddgroupsubitem.Text = row.Cells.Item(1).Value.ToString()
                objaddgroupsubitem.Tag = row.Cells.Item(2).Value.ToString()

                ' Inserting at index 1 makes cell 1 the second column, while cell 2 is kept in the
                ' subitem's Tag rather than shown.
                LVItem.SubItems.Insert(1, objaddgroupsubitem)

            End If

        End Sub

        ''' <summary>
        ''' Dispatches on EnumerationMode. When the mode is neither BrowserService nor
        ''' ActiveDirectory, the combo is left untouched but Processing, the window lock and the
        ''' cursor are still reset.
        ''' </summary>
        Public Sub FillComboWithDomains(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
            Cursor.Current = Cursors.WaitCursor
            Processing = True
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                GetDomainsCombo(cboReference, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ADConnectionManager.GetDomainsComboAD(cboReference, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            End If

            Processing = False
            ' LockWindowUpdate with 0 releases any window whose drawing is locked, letting the
            ' refilled combo repaint.
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' The result is set True before any work and never changed. Errors jump to Error_Label,
        ''' are logged, and resume at L0 so the closing steps still run.
        ''' </summary>
        Public Function GetDomainsCombo(ByRef cboRefernce As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
            Dim lcnMyConnection As Object = Nothing
            Dim lrsDomainList As Object = Nothing
            Dim svrEnmrtnTool As Object
            Dim sRequetedQuery As String = String.Empty
            Dim rsConnect As Object = Nothing
            Dim cmCurCommand As Object = Nothing
            Dim bRes As Boolean = False
            Dim bRecordSetRes As Boolean = False
            GetDomainsCombo = True

            On Error GoTo Error_Label

            ' ABForced runs tblDomains and tblServers through Zap (or ZapSQLTable for SQL) with an
            ' empty filter before the HasData test; the query chosen is the same as in the
            ' unforced branch.
            If ABForced Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                    Zap("tblServers", CurrentPath("NTFSManagerMain.lst", True), "")
                    sRequetedQuery = NTFS_MDB_DOMAIN_QUERY
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ZapSQLTable("[" & MAIN_DB & "tblDomains]", "NTFSSecurityManager-" + My.Computer.Name, "")
                    ZapSQLTable("[" & MAIN_DB & "tblServers]", "NTFSSecurityManager-" + My.Computer.Name, "")
                    sRequetedQuery = "Select * from [" & MAIN_DB & "tblDomains]"

                End If
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    sRequetedQuery = NTFS_MDB_DOMAIN_QUERY
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    sRequetedQuery = "Select * from [" & MAIN_DB & "tblDomains]"
                End If
            End If
            ' IIf evaluates both branches, so CurrentPath is called even for SQL. Enumeration
            ' below runs only when HasData reports no cached domain rows.
            If Not HasData(sRequetedQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" + My.Computer.Name, CurrentPath("NTFSManagerMain.lst", True))) Then
                ' TreeLastRefreshed is stamped only for the "greencomputer" picture; the Fill
                ' default "computers" leaves it unchanged.
                If AStr_SelPict = "greencomputer" Then
                    TreeLastRefreshed = Now
                End If

                svrEnmrtnTool = CreateObject("NTFSManagerSupport.ARKInfo")

                With svrEnmrtnTool
                    .ErrorLogFileName = (CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        .IsMDB = True
                    Else
                        .IsMDB = False
                        ' The "where 1=2" query returns no rows but an open recordset carrying the
                        ' tblDomains columns, which is handed to svrEnmrtnTool as rsSQLConnct.
                        If Not GetSQLRecordSet(cmCurCommand, rsConnect, "NTFSSecurityManager-" + My.Computer.Name, "Select * from [" & MAIN_DB & "tblDomains] where 1=2") Then Exit Function
                        .rsSQLConnct = rsConnect
                    End If

                    ' GetDomainList receives the list-file path for both back ends; for SQL it
                    ' also has rsSQLConnct set above.
                    .GetDomainList(CurrentPath("NTFSManagerMain.lst", True))
                End With
                ' Only the SQL path opened rsConnect and cmCurCommand, so only it closes them
                ' before the reader below opens its own connection.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    CloseRecordsetEx(rsConnect)
                    CloseDBConnectionEx(cmCurCommand)
                End If
                svrEnmrtnTool = Nothing
            End If
            ' The MDB path opens the database named by GObj_DataHandler.DbName("DomainList")
            ' forward-only and read-only. The recordset is opened only if the connection
            ' succeeded, and bRes and bRecordSetRes together gate the read loop.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lcnMyConnection = CreateObject("ADODB.Connection")
                lrsDomainList = CreateObject("ADODB.Recordset")
                bRes = OpenConnection(lcnMyConnection, StartupHelpers.GObj_DataHandler.DbName("DomainList"))
                If bRes Then bRecordSetRes = OpenRecordSet(lrsDomainList, NTFS_MDB_DOMAIN_QUERY, lcnMyConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bRes = OpenDBConnectionEx(lcnMyConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("DomainList"))
                If bRes Then bRecordSetRes = OpenRecordsetEx(lcnMyConnection, lrsDomainList, "Select * from [" & MAIN_DB & "tblDomains]")
            End If
            If bRes Then
                If bRecordSetRes Then
                    While Not lrsDomainList.EOF
                        ' Items.Contains keeps each domain name once, even across repeated calls,
                        ' since the combo is not cleared first.
                        If Not cboRefernce.Items.Contains(lrsDomainList("Domain Name").Value) Then cboRefernce.Items.Add(lrsDomainList("Domain Name").Value)
                        lrsDomainList.MoveNext()
                    End While
                End If
            End If
' L0 is reached both after a normal read and through Resume from Error_Label, so the recordsets
' and connections are closed on either path.
L0:
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(lrsDomainList, True)
                CloseConnection(lcnMyConnection)
            Else
                CloseRecordsetEx(lrsDomainList)
                CloseDBConnectionEx(lcnMyConnection)
                CloseRecordsetEx(rsConnect)
                CloseDBConnectionEx(cmCurCommand)
            End If
            Exit Function
Error_Label:
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsCombo")
            Resume L0
        End Function


        Public Sub FillComboWithComputers(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
            Cursor.Current = Cursors.WaitCursor
            Processing = True

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                GetComputersInDomainForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim bLocalBind As Boolean
                Dim sDomainName As String = String.Empty, sDomainDNS As String = String.Empty
                Dim sFilter As Object = String.Empty

                ' Example: ABWithRoot False, ANodeDomain "CORP" and AStr_DomainName "LAB" give
                ' "LAB"; only ABWithRoot True with a non-Nothing ANodeDomain uses ANodeDomain.
                If ABWithRoot And Not ANodeDomain Is Nothing Then
                    sDomainName = ANodeDomain
                Else
                    sDomainName = AStr_DomainName
                End If

                ' sFilter stays empty for MDB. For SQL it holds the MAIN_DB prefix that names
                ' tblADServers, and it is used only in the SQL branch below.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    sFilter = MAIN_DB
                End If

                ' When GetBindingOptions succeeds, the stored credentials are cleared first.
                ' GetBindingCredentials then fills them and bLocalBind through its ByRef
                ' arguments, and IsLocalBinding is updated before the enumeration call receives
                ' all three.
                If ADConnectionManager.GetBindingOptions(sDomainName, sDomainDNS, Nothing) Then
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    bLocalBind = False
                    ADConnectionManager.GetBindingCredentials(sDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, bLocalBind)
                    ADConnectionManager.IsLocalBinding = bLocalBind
                    ADConnectionManager.ShowStatusEnumerationCombo(sDomainDNS, "enumerateCombo", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    ' AddComboItems runs in both outcomes, so the combo is filled from stored
                    ' items whether or not binding options were found.
                    AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Quotes wraps sDomainName in the filter, limiting Zap to the tblADServers
                        ' rows of this domain.
                        Zap("tblADServers", CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(sDomainName))
                    Else
                        ZapSQLTable("[" & sFilter & "tblADServers]", "NTFSSecurityManager-" + My.Computer.Name, "[Domain Name]=" & Quotes(sDomainName))
                    End If
                    ' Add component if any in store
                    AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                End If
            Else

                ' Modes other than BrowserService and ActiveDirectory skip enumeration and only
                ' load stored items.
                AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            End If

            Processing = False
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Follows the same check-enumerate-read pattern as GetDomainsCombo, but against tblServers
        ''' filtered by domain. The result is set True before work and never changed.
        ''' </summary>
        Public Function GetComputersInDomainForCombo(ByRef cboReferenceCommbo As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
            Dim svrEnmrtnTool As Object
            Dim lcnMyConnection As Object = Nothing
            Dim lrsComputerList As Object = Nothing
            Dim lnLoop As Short
            Dim sSqlMain As String = String.Empty
            Dim rsConnect As Object = Nothing
            Dim cmCurCommand As Object = Nothing
            Dim sDomainName As String
            Dim bRes As Boolean = False
            Dim bRecordSetRes As Boolean = False

            On Error GoTo Error_Label

            If ABWithRoot And Not ANodeDomain Is Nothing Then
                sDomainName = ANodeDomain
            Else
                sDomainName = AStr_DomainName
            End If
            GetComputersInDomainForCombo = True

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                sSqlMain = NTFS_MDB_COMPUTER_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Domain names are embedded with each single quote doubled, so R&D's becomes
                ' 'R&D''s' in the where clause; the read queries below repeat the same escaping.
                sSqlMain = "Select * from [" & MAIN_DB & "tblServers]"
            End If
            ' Bug TD2.0-21 : use of single quotes rather than double quotes
            If Not HasData(sSqlMain & " where [Domain Name]='" & Replace(sDomainName, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" + My.Computer.Name)) Then
                ' Enumeration runs only when HasData finds no cached rows for this domain.
                svrEnmrtnTool = CreateObject("NTFSManagerSupport.ARKInfo")

                With svrEnmrtnTool
                    .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        .IsMDB = True
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        .IsMDB = False
                        ' The empty "where 1=2" recordset exposes the tblServers columns and is
                        ' passed as rsSQLConnct.
                        If Not GetSQLRecordSet(cmCurCommand, rsConnect, "NTFSSecurityManager-" + My.Computer.Name, "Select * from [" & MAIN_DB & "tblServers] where 1=2") Then Exit Function
                        .rsSQLConnct = rsConnect
                    End If
                    'Bug TD2.0-234 : Data is not stored in ADServers.mdb and server.mdb
                    'For that passed the parameter as ".GetComputersInDomain(sDomainName, CurrentPath("NTFSManagerMain.lst"), 0)" at the place of ".GetComputersInDomain(sDomainName, CurrentPath("NTFSManagerMain.lst"), False)"
                    .GetComputersInDomain(sDomainName, CurrentPath("NTFSManagerMain.lst", True), 0)
                End With
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    CloseRecordsetEx(rsConnect)
                    CloseDBConnectionEx(cmCurCommand)
                End If
                svrEnmrtnTool = Nothing
            End If
            ' The MDB branch ignores the open results. If the recordset did not open, the EOF test
            ' below raises an error that is logged at Error_Label before the closing steps at L0.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lcnMyConnection = CreateObject("ADODB.Connection")
                lrsComputerList = CreateObject("ADODB.Recordset")
                OpenConnection(lcnMyConnection, CurrentPath("NTFSManagerMain.lst", True))
                OpenRecordSet(lrsComputerList, "Select * from tblServers where [Domain Name]='" & Replace(sDomainName, "'", "''") & "'", lcnMyConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(lcnMyConnection, "NTFSSecurityManager-" + My.Computer.Name) Then
                    OpenRecordsetEx(lcnMyConnection, lrsComputerList, "Select * from [" & MAIN_DB & "tblServers] where [Domain Name]='" & Replace(sDomainName, "'", "''") & "'")
                End If
            End If

            lnLoop = 0
            ' Both branches add each distinct Host Name from the domain-filtered recordset,
            ' leaving existing combo items in place.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                If Not lrsComputerList.EOF Then
                    While Not lrsComputerList.EOF
                        If Not cboReferenceCommbo.Items.Contains(lrsComputerList("Host Name").value) Then cboReferenceCommbo.Items.Add(lrsComputerList("Host Name").value)
                        lrsComputerList.MoveNext()
                    End While
                End If
            Else
                If Not lrsComputerList.EOF Then
                    While Not lrsComputerList.EOF
                        If Not cboReferenceCommbo.Items.Contains(lrsComputerList("Host Name").value) Then cboReferenceCommbo.Items.Add(lrsComputerList("Host Name").value)
                        lrsComputerList.MoveNext()
                    End While
                End If

            End If
' Reached after the read or through Resume from Error_Label. The SQL branch also closes rsConnect
' and cmCurCommand, which are still Nothing when enumeration was skipped.
L0:
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(lrsComputerList, True)
                CloseConnection(lcnMyConnection)
            Else
                CloseRecordsetEx(lrsComputerList)
                CloseDBConnectionEx(lcnMyConnection)
                CloseRecordsetEx(rsConnect)
                CloseDBConnectionEx(cmCurCommand)
            End If
            Exit Function
Error_Label:
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainForCombo")
            Resume L0
        End Function

    End Module

End Namespace
