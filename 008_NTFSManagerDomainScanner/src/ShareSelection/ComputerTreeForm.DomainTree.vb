Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' runningprocessfrm is both the image key of each added node and a caller tag compared with
	''' "greencomputer".
	''' </summary>
	Private Function LoadDomainTree(ByRef thistree As TreeView, ByRef AddSingleNode As Boolean, ByRef IsChooserTree As Boolean, ByRef runningprocessfrm As String, ByRef ToInclude As Boolean) As Boolean
		On Error GoTo Err_Renamed
		Dim domainsMarkerNode, UsesThisDomain As System.Windows.Forms.TreeNode
		UsesThisDomain = New System.Windows.Forms.TreeNode
		domainsMarkerNode = New System.Windows.Forms.TreeNode
		Dim enumConnection As Object
		Dim enumRecordset As Object
		Dim domainsQuery As String = String.Empty
		enumConnection = Nothing
		enumRecordset = Nothing
		
		Dim FirstDomainEnumerate As Object
		Dim rst, con As Object
		Dim ok As Boolean
		Dim connected As Boolean
		
		
		' No path sets this to False, errors included.
		LoadDomainTree = True
		If ToInclude Then
			' BackEndDatabase 0 is the .lst file database. 1 is the SQL database named per
			' machine, e.g. "NTFSSecurityManager-PC01". Any other value leaves domainsQuery empty.
			If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				' Emptying both tables makes HasData below return False, which forces a fresh
				' enumeration.
				NTFSManagerCommon.mGlob.Zap("tblDomains", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
				NTFSManagerCommon.mGlob.Zap("tblServers", NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                domainsQuery = "Select * from [tblDomains]"
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                NTFSManagerCommon.mGlob.ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                NTFSManagerCommon.mGlob.ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                domainsQuery = "Select * from [MainDBtblDomains]"
            End If
		Else
			
			' Without ToInclude the stored domains are kept, and enumeration runs only if the
			' table is empty.
			If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				domainsQuery = "Select * from [tblDomains]"
			ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then 
				domainsQuery = "Select * from [MainDBtblDomains]"
			End If
			
		End If
        If NTFSManagerCommon.mGlob.HasData(domainsQuery, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True)))) = False Then
			' Only this caller records when the tree was last refreshed.
			If runningprocessfrm = "greencomputer" Then
                NTFSManagerCommon.mGlob.TreeLastRefreshed = Now
			End If
			FirstDomainEnumerate = CreateObject("NTFSManagerSupport.ARKInfo")
            FirstDomainEnumerate.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
			If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				FirstDomainEnumerate.IsMDB = True
			Else
				FirstDomainEnumerate.IsMDB = False
				
				' The query matches no rows. It only opens enumRecordset so the enumerator can be handed
				' a live connection. If it fails, the function returns True and the tree is
				' unchanged.
				If NTFSManagerCommon.mGlob.GetSQLRecordSet(enumConnection, enumRecordset, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
					Exit Function
				End If
				FirstDomainEnumerate.rsSQLConnct = enumRecordset
			End If
			
			' The same .lst path is passed in SQL mode too, where the enumerator also holds the
			' recordset set above.
			FirstDomainEnumerate.GetDomainList(NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
			' The SQL enumeration connection is closed here and closed again at exit.
			If NTFSManagerCommon.ADConnectionManager.BackEndDatabase <> NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
				NTFSManagerCommon.mGlob.CloseRecordsetEx(enumRecordset)
				NTFSManagerCommon.mGlob.CloseDBConnectionEx(enumConnection)
			End If
			
			FirstDomainEnumerate = Nothing
		End If
		
		con = CreateObject("ADODB.Connection")
		rst = CreateObject("ADODB.Recordset")
		
		If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
			con = CreateObject("ADODB.Connection")
			rst = CreateObject("ADODB.Recordset")
			' Rows are read once front to back, so a forward-only, read-only cursor is enough.
			ok = NTFSManagerCommon.mGlob.OpenConnection(con, _dataHandler.DbName("DomainList"))
			If ok = True Then
				connected = NTFSManagerCommon.mGlob.OpenRecordSet(rst, "Select * from [tblDomains]", con, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockReadOnly)
			End If
			
		ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then 
			
			ok = NTFSManagerCommon.mGlob.OpenDBConnectionEx(con, _dataHandler.SingleSQLDbName("DomainList"))
			If ok = True Then
				connected = NTFSManagerCommon.mGlob.OpenRecordsetEx(con, rst, "Select * from [MainDBtblDomains]")
			End If
			
		End If
		' If the connection or the recordset fails to open, no node is added and cleanup still
		' runs.
		If ok = True Then
			If connected Then
				' Each row's "Domain Name" is used as node key and text, and the ContainsKey
				' checks skip names already present.
				Do Until rst.EOF
					If IsChooserTree Then
						If IsChooserTree Then
							' Chooser trees need at least one root node; if there is none,
							' Nodes(0) raises an error, which is logged.
							If thistree.Nodes(0).Nodes.ContainsKey("Slash") = False Then
								domainsMarkerNode = thistree.Nodes(0).Nodes.Add("Slash", "Domains", runningprocessfrm, runningprocessfrm)
								domainsMarkerNode.ImageKey = "dots"
								domainsMarkerNode.SelectedImageKey = "dots"
								domainsMarkerNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                domainsMarkerNode.Text = domainsMarkerNode.Text & ""
							End If
							If thistree.Nodes(0).Nodes.ContainsKey(rst("Domain Name").Value) = False Then
								UsesThisDomain = thistree.Nodes(0).Nodes.Add(rst("Domain Name").Value, rst("Domain Name").Value, runningprocessfrm, runningprocessfrm)
							End If
						Else
							If thistree.Nodes.ContainsKey("Slash") = False Then
								domainsMarkerNode = thistree.Nodes.Add("Slash", "Domains", runningprocessfrm, runningprocessfrm)
								domainsMarkerNode.ImageKey = "dots"
								domainsMarkerNode.SelectedImageKey = "dots"
								domainsMarkerNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                domainsMarkerNode.Text = domainsMarkerNode.Text & ""
							End If
							If thistree.Nodes("Slash").Nodes.ContainsKey(rst("Domain Name").Value) = False Then
								UsesThisDomain = thistree.Nodes("Slash").Nodes.Add("", rst("Domain Name").Value, runningprocessfrm, runningprocessfrm)
							End If
						End If
					Else
						' An existing domain node is reused, so the placeholder and naming steps
						' below apply to it as well.
						If thistree.Nodes.ContainsKey("Slash") = False Then
							domainsMarkerNode = thistree.Nodes.Add("Slash", "Domains", runningprocessfrm, runningprocessfrm)
							domainsMarkerNode.ImageKey = "dots"
							domainsMarkerNode.SelectedImageKey = "dots"
							domainsMarkerNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            domainsMarkerNode.Text = domainsMarkerNode.Text & ""
						End If
						If thistree.Nodes("Slash").Nodes.ContainsKey(rst("Domain Name").Value) = False Then
							UsesThisDomain = thistree.Nodes("Slash").Nodes.Add(rst("Domain Name").Value, rst("Domain Name").Value, runningprocessfrm, runningprocessfrm)
						Else
							UsesThisDomain = thistree.Nodes("Slash").Nodes(CStr(rst("Domain Name").Value))
						End If
					End If
					If AddSingleNode = False Then
						' The placeholder is keyed by its own text, so repeated calls add it at
						' most once per domain node.
						If UsesThisDomain.Nodes.ContainsKey("Searching computers...") = False Then
							UsesThisDomain.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
						End If
						' E.g. domain "CORP" on the "frmChooseComputers" form ends up named
						' "DCORP"; on other forms the name is left as it was.
						If thistree.FindForm.Name = "frmChooseComputers" Then
							UsesThisDomain.Name = "D" & UsesThisDomain.Text
						End If
                    Else
						' Single-node mode names the node after its text, e.g. "CORP".
						UsesThisDomain.Name = UsesThisDomain.Text
					End If
					rst.MoveNext()
				Loop 
			End If
		End If
		
		' domainsMarkerNode starts as a detached node, so if "Slash" was already in the tree before
		' this call, or no row was read, this expands nothing that is shown.
		domainsMarkerNode.Expand()
' Reached on the normal path and, through Resume, after a logged error, so connections are closed
' either way.
Exit_Renamed: 
		' In MDB mode the enumeration objects were never opened, so only the reading pair is
		' closed.
		If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
			NTFSManagerCommon.mGlob.CloseRecordset(rst, True)
			NTFSManagerCommon.mGlob.CloseConnection(con)
		Else
			NTFSManagerCommon.mGlob.CloseRecordsetEx(rst)
			NTFSManagerCommon.mGlob.CloseDBConnectionEx(con)
			NTFSManagerCommon.mGlob.CloseRecordsetEx(enumRecordset)
			NTFSManagerCommon.mGlob.CloseDBConnectionEx(enumConnection)
		End If
		
		Exit Function   'BUG: This line of code was added to prevent code from incorrectly running into error handling code.
Err_Renamed: 
		' After logging the error number and description, control resumes at the cleanup label,
		' and the function returns the True set earlier.
		NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
		Resume Exit_Renamed
	End Function
End Class
End Namespace
