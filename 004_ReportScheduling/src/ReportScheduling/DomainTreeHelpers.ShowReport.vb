' Shows the report for the node selected in the active MDI child's enterprise tree. It first
' checks the status table for rows about that node, and the result decides whether an options
' dialog opens or the stored data is reused. Then it builds a late-bound collector for the current
' resource, passes it the parent form's options, and either runs Collect or reads the stored
' collection date. Finally it loads the collector's Query into the handler's grid. All steps share
' state through GObj_DataHandler and its ParentForm, which the dialogs write and the collector
' reads.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.ADConnectionManager
Imports NTFSManagerCommon.mGlob
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace ReportScheduling
Partial Module DomainTreeHelpers
#Region "ShowReport"
    ''' <summary>
    ''' ReportGenerated and ReportStatus are outputs, filled by the status lookup, by
    ''' GetReportCollectionDate or by Collect. ShowDialog and ABForced are ByVal, so the changes
    ''' made below stay inside this call.
    ''' </summary>
    Public Sub ShowReport(ByVal ABForced As Boolean, ByVal ShowDialog As Boolean, ByRef ReportGenerated As String, ByRef ReportStatus As String)
        ' Any failing statement is skipped and the next one runs, so values read from forms or the
        ' collector may keep their defaults instead of stopping the method.
        On Error Resume Next
        Dim ScanOption As Short
        Dim cScanProfileName As String = ""
        Dim bCollectData As Boolean
        Dim strMessage As String = ""
        Dim i As Integer
        Dim strComp As String = ""
        Dim oConnection As Object = Nothing
        Dim gHandler As NTFSManagerAnalyser.DataHandler
        gHandler = GObj_DataHandler
        ' Without a parent form or an active MDI child there is nothing to draw into, so the
        ' method ends before touching the grid.
        If gHandler.ParentForm Is Nothing Then Return
        If My.Forms.MainForm.ActiveMdiChild Is Nothing Then Return
        ' Removing all columns clears the previous report, so it is not left on screen while new
        ' data is collected.
        gHandler.ParentForm.Grd1.ColumnCount = 0
        gHandler.ParentForm.Grd1.Refresh()

        ' The handle is captured here so it can be passed to the Policies collector further down.
        Dim m_handle As Integer = gHandler.ParentForm.Handle.ToInt32
        ' The status lookup runs only when the caller did not ask for the dialog and the tab is
        ' one of these five. Any other tab keeps the caller's ShowDialog value.
        If ShowDialog = False And (gHandler.GStr_Tab = "Resources-Folders" Or gHandler.GStr_Tab = "Resources-Files" Or gHandler.GStr_Tab = "Domains-Summary" Or gHandler.GStr_Tab = "Domains-Shares" Or gHandler.GStr_Tab = "Domains-Applications") Then
            ' Nodes shown with an error image skip the lookup, so ShowDialog stays False and no
            ' dialog opens for them.
            If Not (CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "domainerror" Or CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "computererror") Then
                If gHandler.GStr_Tab = "Resources-Folders" Then
                    Dim sql As String = String.Empty
                    Dim sqlD As String = String.Empty

                    ' Called before the queries are built, because the queries read
                    ' gHandler.GStr_Host.
                    Call SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, gHandler.GStr_Resource)

                    ' MDB stores status in tblStatus and SQL in ResourcetblStatus. Src is the host
                    ' name prefixed with two backslashes, so host FS01 is matched as \\FS01.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        sql = "Select ReportStatus from tblStatus Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                        sqlD = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                    Else
                        sql = "Select ReportStatus from [ResourcetblStatus] Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                        sqlD = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                    End If
                    ' If HasData finds no status row, ShowDialog becomes True and the options
                    ' dialog opens below to start a first collection. The database name comes from
                    ' DbName for MDB and from SingleSQLDbName otherwise.
                    ShowDialog = Not HasData(sql, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")))
                    ' When data already exists, the status and date go straight into the ByRef
                    ' outputs. MakeForcedRefresh then receives that date together with both flags.
                    If ShowDialog = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If


                ElseIf gHandler.GStr_Tab = "Resources-Files" Then
                    ' Same lookup as the Folders branch, keyed on ReportName "Files".
                    Dim sql As String = String.Empty
                    Dim sqlD As String = String.Empty

                    Call SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, gHandler.GStr_Resource)

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        sql = "Select ReportStatus from tblStatus Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                        sqlD = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                    Else
                        sql = "Select ReportStatus from [ResourcetblStatus] Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                        sqlD = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" + Quotes("\\" + gHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                    End If

                    ShowDialog = Not HasData(sql, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")))
                    If ShowDialog = False Then

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Resources"), gHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If

                ElseIf gHandler.GStr_Tab = "Domains-Summary" Or gHandler.GStr_Tab = "Domains-Shares" Or gHandler.GStr_Tab = "Domains-Applications" Then
                    Dim cFunction As String

                    Call SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, gHandler.GStr_Resource)

                    ' Takes the text after the first hyphen. "Domains-Shares" has its hyphen at
                    ' position 8, so Mid starts at 9 and gives "Shares".
                    cFunction = Mid(gHandler.GStr_Tab, InStr(gHandler.GStr_Tab, "-") + 1)
                    Dim sql As String = String.Empty
                    Dim sqlD As String = String.Empty
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        sql = "Select ReportStatus from tblStatus Where Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName = " + Quotes(cFunction)
                        sqlD = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName = " + Quotes(cFunction)
                    Else
                        ' Only the SQL option gets the DomtblStatus queries; any other option
                        ' leaves sql empty.
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            sql = "Select ReportStatus from [DomtblStatus] Where Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName = " + Quotes(cFunction)
                            sqlD = "Select ReportStatus,ReportDate from [DomtblStatus] Where Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName = " + Quotes(cFunction)
                        End If
                    End If
                    ' Domain reports are looked up in the "Domains" database and keyed by domain
                    ' name rather than by host.
                    ShowDialog = Not HasData(sql, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Domains"), gHandler.SingleSQLDbName("Domains")))
                    If ShowDialog = False Then

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Domains"), gHandler.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(sqlD, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, gHandler.DbName("Domains"), gHandler.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If

                ElseIf gHandler.GStr_Resource = "EnvironmentInfos" Then
                    Dim cFunction As String
                    Call SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, gHandler.GStr_Resource)

                    cFunction = Mid(gHandler.GStr_Tab, InStr(gHandler.GStr_Tab, "-") + 1)
                    ' This branch queries the bracketed tblStatus table in the database named
                    ' after the resource, whatever the back end.
                    ShowDialog = Not HasData("Select ReportStatus from [tblStatus] Where Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName = " + Quotes(cFunction), gHandler.DbName(gHandler.GStr_Resource))
                End If

            End If
        End If

        ' Events and EnvironmentInfos open no dialog here, so for them bCollectData keeps its
        ' default False.
        If gHandler.GStr_Resource = "Events" And ShowDialog = True Then

        ElseIf gHandler.GStr_Resource = "Resources" And ShowDialog = True Then

            ' The dialog's object type follows the tab. LockWindowUpdate stops the parent form
            ' repainting while the modal dialog is open.
            If gHandler.GStr_Tab = "Resources-Folders" Or gHandler.GStr_Tab = "Resources-Files" Then
                Dim fResources As New FolderPermissionsDialog
                If gHandler.GStr_Tab = "Resources-Folders" Then
                    fResources.objectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders
                ElseIf gHandler.GStr_Tab = "Resources-Files" Then
                    fResources.objectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles
                End If
                fResources.DomainName = gHandler.GstrCustomDomainName
                Call LockWindowUpdate(gHandler.ParentForm.Handle.ToInt32)
                Call fResources.ShowDialog(My.Forms.MainForm)
                fResources = Nothing
                Call LockWindowUpdate(0)
                Call gHandler.ParentForm.Refresh()
                ' Both flags follow the parent form's IsCancelled, so confirming the dialog both
                ' collects and forces. Cancelling leaves bCollectData False and the stored date is
                ' read instead.
                bCollectData = Not gHandler.ParentForm.IsCancelled
                ABForced = Not gHandler.ParentForm.IsCancelled
            End If

        ElseIf gHandler.GStr_Resource = "Domains" And ShowDialog = True Then


            If gHandler.GStr_Tab = "Domains-Summary" Or gHandler.GStr_Tab = "Domains-Shares" Or gHandler.GStr_Tab = "Domains-Applications" Then

                Call LockWindowUpdate(My.Forms.MainForm.ActiveMdiChild.Handle.ToInt32)
                ' Setting the default instance to Nothing makes the next access create a fresh
                ' form, so old selections are not reused.
                My.Forms.HostSelectionForm.ShowDialog()
                My.Forms.HostSelectionForm = Nothing
                Call LockWindowUpdate(0)
                My.Forms.HostSelectionForm = Nothing
                ' Scan option and profile name are read from the parent form after the dialog
                ' closes and are passed on to Collect.
                ScanOption = gHandler.ParentForm.ScanOption
                cScanProfileName = gHandler.ParentForm.ScanProfileName
                Call gHandler.ParentForm.Refresh()
                bCollectData = Not gHandler.ParentForm.IsCancelled
                ABForced = Not gHandler.ParentForm.IsCancelled
            End If
        ElseIf gHandler.GStr_Resource = "EnvironmentInfos" And ShowDialog = True Then

        End If
        ' The label says " Server" only for nodes with the "greencomputer" image and " Domain"
        ' otherwise, for example "Collecting data for 'CORP' Domain...".
        My.Forms.MainForm.MessageLabel.Text = "Collecting data for '" & CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.Text & "'" & (IIf(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "greencomputer", " Server", " Domain")) & "...     "
        Call LockWindowUpdate(gHandler.ParentForm.Handle.ToInt32)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim bCancel As Boolean = False
        ' DoEvents lets the label and the wait cursor repaint before the long collection starts.
        System.Windows.Forms.Application.DoEvents()
        If bCancel Then
        Else
            Dim Server As String
            Dim cResName As String
            Dim o As Object
            Server = IIf(Len(gHandler.GStr_Domain) = 0, gHandler.GStr_Host, gHandler.GStr_Domain)
            ' The resource name minus its last character names the collector, so "Resources"
            ' becomes "Resource" and "Domains" becomes "Domain".
            cResName = Left(gHandler.GStr_Resource, Len(gHandler.GStr_Resource) - 1)
            ' The C, V and F flags are removed from the form tag before this run appends them
            ' again from its own results.
            gHandler.ParentForm.Tag = Replace(gHandler.ParentForm.Tag, "C", "")
            gHandler.ParentForm.Tag = Replace(gHandler.ParentForm.Tag, "V", "")
            gHandler.ParentForm.Tag = Replace(gHandler.ParentForm.Tag, "F", "")
            ' The collector is held as Object, so every member used below is resolved at run time.
            o = CreateObjectForARKManager(cResName)

            Call SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, gHandler.GStr_Resource)
            ' On SQL the shared handler gets the timestamp from SetTimeStamp before the collector
            ' takes that handler.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.Gstr_TableTimeStamp = SetTimeStamp(gHandler.GStr_Resource)
            End If
            ' The collector works on the same global handler; the reference is released after the
            ' grid is filled.
            o.GObj_DataHandler = GObj_DataHandler
            Dim bReportGenerated As Boolean
            If gHandler.GStr_Resource = "Events" Then

            ElseIf gHandler.GStr_Resource = "Registrys" Then

            ElseIf gHandler.GStr_Resource = "Resources" And (gHandler.GStr_Tab = "Resources-Folders" Or gHandler.GStr_Tab = "Resources-Files") Then

                ' The options chosen in the folder dialog are held on the parent form and are
                ' copied into the collector here.
                o.ListOfShares = gHandler.ParentForm.ListOfShares
                o.ListOption = gHandler.ParentForm.ListOption
                o.ListWhat = gHandler.ParentForm.ListWhat
                o.Enumerate = gHandler.ParentForm.Enumerate
                o.SubFolderLevel = gHandler.ParentForm.SubFolderLevel
                o.HideIdenticalPermissions = gHandler.ParentForm.HideIdenticalPermissions
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' On SQL the collector's timestamp is replaced by RES_DB.
                    o.Gstr_TableTimeStamp = RES_DB
                End If
                bReportGenerated = True
                ' bReportGenerated is preset to True so the grid is filled even without a new
                ' collection; in that case only the stored collection date is read.
                If bCollectData Then
                    bReportGenerated = o.Collect(strMessage, ABForced, ReportGenerated)
                Else
                    Call GetReportCollectionDate(gHandler.GStr_Tab, ReportGenerated, ReportStatus)
                End If

            ElseIf gHandler.GStr_Resource = "Domains" And (gHandler.GStr_Tab = "Domains-Summary" Or gHandler.GStr_Tab = "Domains-Shares" Or gHandler.GStr_Tab = "Domains-Applications") Then

                ' Stored connection credentials for the domain go onto the collector; if there are
                ' none, both values are set to Nothing.
                o.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                Dim cDomain As String = GObj_DataHandler.GStr_Domain
                If NTFSManagerCommon.gobjConnectionMGR.GetConnectionObject(cDomain, oConnection) Then
                    o.ConnectAsUserName = oConnection.GetInfo(NTFSManagerCommon.ConMGRPropertyEnum.ConMGRPropertyUserName)
                    o.ConnectAsUserPassword = oConnection.GetInfo(NTFSManagerCommon.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    oConnection = Nothing
                Else
                    o.ConnectAsUserName = Nothing
                    o.ConnectAsUserPassword = Nothing
                End If
                bReportGenerated = True
                o.BackEndDatabase = ADConnectionManager.BackEndDatabase
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    o.Gstr_TableTimeStamp = DOM_DB
                End If
                ' With Active Directory enumeration, a first-time scan (ScanOption 0) that the
                ' user confirmed saves the domain's computer list before Collect runs.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    If ScanOption = 0 Then
                        If gHandler.GStr_Tab <> "Domains-Trust" Then
                            If Not gHandler.ParentForm.IsCancelled Then
                                If bCollectData Then
                                    ADConnectionManager.SaveComputerListForADEntireDomainScan(cDomain, gHandler.DbName(gHandler.GStr_Resource), GObj_DataHandler.SingleSQLDbName(gHandler.GStr_Resource))
                                    ScanOption = 1 ' To avoid Double Enumeration
                                End If
                            End If

                        End If
                    End If
                End If
                o.EnumMode = ADConnectionManager.EnumerationMode

                bReportGenerated = True

                ' Collect takes the credentials returned by GetUserNamePasswordForDomain, not the
                ' ConnectAs values set above.
                If bCollectData Then
                    Dim cUserName As String = String.Empty
                    Dim cPassword As String = String.Empty
                    Call ADConnectionManager.GetUserNamePasswordForDomain(cDomain, cUserName, cPassword)
                    bReportGenerated = o.Collect(cUserName, cPassword, strMessage, ABForced, ScanOption, cScanProfileName, ReportGenerated)
                Else
                    Call GetReportCollectionDate(gHandler.GStr_Tab, ReportGenerated, ReportStatus)
                End If
                ' If the dialog was cancelled and AD lists no servers for the domain, the domain's
                ' rows are deleted from every report table and from the status table.
                If Not bCollectData AndAlso gHandler.ParentForm.IsCancelled Then
                    Dim cDBPREFIX As Object = String.Empty
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then cDBPREFIX = MAIN_DB
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                        ' Single quotes in the domain are doubled for the SQL literal, so a'b
                        ' becomes a''b. On SQL the table name gets the MAIN_DB prefix.
                        Dim strServers As String = "Select * from [" & cDBPREFIX & "tblADServers] where [Domain Name]='" & Replace(cDomain, "'", "''") & "'"
                        ' MDB checks the main list file found by CurrentPath; SQL checks the
                        ' database named "NTFSSecurityManager-" plus the machine name.
                        If HasData(strServers, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" + My.Computer.Name)) = False Then
                            If (gHandler.GStr_Tab <> "Domains-Trust") Then
                                ' UBound gives the last index of the table array that GetTables
                                ' returns for this tab; each entry is cleared by domain name.
                                For i = 0 To UBound(GetTables(gHandler.GStr_Tab))
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                                        Zap(GetTables(gHandler.GStr_Tab)(i), gHandler.DbName("."), "[Domain Name]=" + Quotes(gHandler.GStr_Domain))
                                    Else
                                        ZapSQLTable(GetTables(gHandler.GStr_Tab)(i), gHandler.SingleSQLDbName("."), "[Domain Name]=" + Quotes(gHandler.GStr_Domain))
                                    End If
                                Next
                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    ' The status row is matched on the domain and the handler's
                                    ' CollectionKey, so the next visit finds no data and opens the
                                    ' dialog again.
                                    Zap("tblStatus", gHandler.DbName("."), "Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName=" + Quotes(gHandler.CollectionKey))
                                Else
                                    ZapSQLTable("[" + gHandler.GetTableResName(".") + "tblStatus]", gHandler.SingleSQLDbName("."), "Src=" + Quotes(gHandler.GStr_Domain) + " And ReportName=" + Quotes(gHandler.CollectionKey))
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf gHandler.GStr_Resource = "Policies" Then

                ' The Policies collector receives the parent window handle in place of the date
                ' output.
                bReportGenerated = o.Collect(strMessage, ABForced, m_handle)
            Else

                ' Every other resource, including Events and Registrys, uses the three-argument
                ' Collect that fills ReportGenerated.
                bReportGenerated = o.Collect(strMessage, ABForced, ReportGenerated)

            End If

            ' Painting is unlocked and the form is refreshed before the grid is filled, so the
            ' loaded rows are drawn.
            Call LockWindowUpdate(0)
            gHandler.ParentForm.BringToFront()
            gHandler.ParentForm.Refresh()
            System.Windows.Forms.Application.DoEvents()

            If bReportGenerated = True Then
                ' These tabs get no C or D flag. Other tabs append "C" when the message is
                ' "Canceled" and "D" when it is "Done".
                If gHandler.GStr_Tab = "Resources-Folders" Or gHandler.GStr_Tab = "Domains-Summary" Or gHandler.GStr_Tab = "Resources-Files" Or gHandler.GStr_Resource = "EnvironmentInfos" Then

                Else
                    If strMessage = "Canceled" Then gHandler.ParentForm.Tag = gHandler.ParentForm.Tag & "C"
                    If strMessage = "Done" Then gHandler.ParentForm.Tag = gHandler.ParentForm.Tag & "D"
                End If

                ' For example, a cancelled run on a customized and filtered view leaves a tag
                ' ending in "CVF".
                If o.IsCustomized Then
                    gHandler.ParentForm.Tag = gHandler.ParentForm.Tag & "V"
                End If
                If o.IsFiltered Then
                    gHandler.ParentForm.Tag = gHandler.ParentForm.Tag & "F"
                End If
                ' The collector's Query runs against the "." database through the grid filler that
                ' matches the back end.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call FillDGrid(gHandler.GGrid, o.Query, gHandler.DbName("."), "", False, True)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call FillDGridSQL(gHandler.GGrid, o.Query, gHandler.SingleSQLDbName("."), "", False, True)
                    End If
                End If

                ' Query, database name and date are stored on the parent form so the same report
                ' can be reopened later.
                gHandler.ParentForm.ReportViewerSQLQuery = o.Query
                gHandler.ParentForm.ReportDBName = GObj_DataHandler.DbName(".")
                gHandler.ParentForm.ReportDate = ReportGenerated
            End If
            o.GObj_DataHandler = Nothing
            o = Nothing
            gHandler.ParentForm.Enabled = True
            ' ReportDate is set even when no report was generated, so the form always shows the
            ' latest ReportGenerated value.
            gHandler.ParentForm.ReportDate = ReportGenerated
            ' strComp keeps its initial value, so for Events the host field is reset here and for
            ' every resource at the end.
            If gHandler.GStr_Resource = "Events" Then
                gHandler.GStr_Host = strComp
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Call SetStatus()
            gHandler = Nothing
        End If
        ' Painting is unlocked again on every path that reaches the end of the method.
        Call LockWindowUpdate(0)
        GObj_DataHandler.GStr_Host = strComp

    End Sub
#End Region

End Module
End Namespace
