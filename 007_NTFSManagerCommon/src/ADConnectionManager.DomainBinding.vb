' Binds to Active Directory domains and keeps the shared connection list that the
' domain-connection grids show. MakeBinding resolves a domain's PDC through GetPDCName, opens an
' LDAP entry on it and reads the forest name to prove the credentials work. GetBindingOptions and
' EstablishLDAPConnection choose between profile credentials, temporary-profile credentials, the
' logon context and a prompt. They leave the chosen credentials in the shared ServerEnumUserName
' and ServerEnumPassword fields. ConnectionTable rows, found by domain name, feed
' LoadExistingConnection and are changed by UpdateConnectionTable and DeleteConnectionEntry.
' CollectADComputersInDomain must run GetBindingOptions before it enumerates computers, because
' the enumeration reads those shared credential fields.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.Security.Principal
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Permissions


Partial Public Class ADConnectionManager


	''' <summary>
	''' Returns True only when the PDC answers an LDAP bind and Forest.GetForest succeeds, and
	''' passes the forest name back through strCuurentForestName. IsLocal True binds with the
	''' current process identity instead of Username/Password. Every failure shows a message box,
	''' owned by ParentWindow when one is given, and returns False.
	''' </summary>
	Public Shared Function MakeBinding(Byref strDomainName As String, Username As String, Password As String, Optional IsLocal As Boolean = False, Optional ParentWindow As System.Windows.Forms.IWin32Window = Nothing, Optional Byref strCuurentForestName As String = Nothing) As Boolean
		Dim blnSucess As Boolean = False
		Dim objDirEntry As New DirectoryEntry()
		Dim strPDCName As String = String.Empty
		Dim blnIsNativeMode As Boolean = False
		Try
			' strPDCName is still empty at this point, so GetPDCName is called on every invocation
			' and also reports whether the domain is in native mode.
			If strPDCName = String.Empty Then
				strPDCName = GetPDCName(strDomainName, blnIsNativeMode)
				If Not strPDCName = String.Empty Then
					strPDCName = strPDCName.Replace("\\", "").Trim()
				End If
			End If
			' An empty PDC name means the domain could not be resolved, so the user is told and no
			' LDAP bind is tried.
			If strPDCName = String.Empty Then
				If ParentWindow IsNot Nothing Then
					MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				End If
				Return False
			End If
			' Without credentials, DirectoryEntry uses the caller's security context. That is the
			' IsLocal case.
			If IsLocal = False Then
				If strPDCName <> String.Empty Then
					objDirEntry = New DirectoryEntry("LDAP://" + strPDCName, Username, Password)
				End If
			Else
				If strPDCName <> String.Empty Then
					objDirEntry = New DirectoryEntry("LDAP://" + strPDCName)
				End If
			End If
			If objDirEntry Is Nothing Then
			Else
				' Reading Guid forces DirectoryEntry to bind to the server, so bad credentials or
				' an unreachable PDC raise here and land in the Catch block rather than later.
				If objDirEntry.Guid.ToString() Is Nothing Then
				Else
					If String.IsNullOrEmpty(objDirEntry.Guid.ToString()) Then
					Else
						Dim objContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
						If IsLocal = False Then
							' A DirectoryServer context targets the resolved PDC directly, so the
							' forest is looked up through the same server and credentials that
							' just bound.
							objContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strPDCName, Username, Password)
						Else
							objContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer, strPDCName)
						End If
						Dim objForest As System.DirectoryServices.ActiveDirectory.Forest = System.DirectoryServices.ActiveDirectory.Forest.GetForest(objContext)
						Dim strForestName As String = String.Empty
						' The forest name is copied out before the Forest object is disposed.
						strCuurentForestName = objForest.Name
						objForest.Dispose()
						blnSucess = True
					End If
				End If
			End If
		Catch ex As Exception
			' The Catch branch chooses its message from Err.Number. The first code is shown as a
			' missing domain, the second as a logon failure, and anything else shows the exception
			' text.
			If Err.Number = -2147467259 Then
				If ParentWindow IsNot Nothing Then
					MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				End If
			ElseIf Err.Number = -2147023677 Then
				If ParentWindow IsNot Nothing Then
					MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				End If
				' After a logon failure, any existing network connection to \\PDC is cancelled
				' with force set to True. Its result is overwritten with False further down, so it
				' never changes the return value.
				If String.IsNullOrEmpty(strPDCName) = False Then
					Dim strComputerName As String = String.Empty
					strComputerName = strPDCName
					Dim CurrDisplayMsg As String = Nothing
					CurrDisplayMsg = "\\" + strComputerName
					If String.IsNullOrEmpty(strComputerName) = False Then
						blnSucess = WNetCancelConnection2(CurrDisplayMsg, 0, True)
					End If
				End If
			Else
				If ParentWindow IsNot Nothing Then
					MessageBox.Show(ParentWindow, ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					MessageBox.Show(ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
				End If
			End If
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBinding for domain=" & strDomainName)
			blnSucess = False
		Finally
			' Runs on every path, including the early Return False, so the DirectoryEntry created
			' at the top is always disposed.
			If objDirEntry IsNot Nothing Then
				objDirEntry.Dispose()
			End If
		End Try
		Return blnSucess
	End Function

	''' <summary>
	''' Binds to the domain's root through a Domain context, choosing credentials by the shared
	''' IsLocalBinding flag rather than a parameter. On success objEntry receives the domain's
	''' DirectoryEntry, and the caller then owns it. On failure objEntry is left as it was and the
	''' error is only logged.
	''' </summary>
	Public Shared Function OpenLDAPBinding(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByRef objEntry As DirectoryEntry) As Boolean
		Dim objContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
		Dim objDomain As System.DirectoryServices.ActiveDirectory.Domain
		Dim objDirectoryEntry As System.DirectoryServices.DirectoryEntry
		Dim blnStatus As Boolean = False
		Try
			If IsLocalBinding = False Then
				objContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, DomainName, UserName, Password)
			Else
				objContext = New System.DirectoryServices.ActiveDirectory.DirectoryContext(System.DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, DomainName)
			End If
			objDomain = System.DirectoryServices.ActiveDirectory.Domain.GetDomain(objContext)
			objDirectoryEntry = objDomain.GetDirectoryEntry()
			If objDirectoryEntry IsNot Nothing Then
				If Not String.IsNullOrEmpty(objDirectoryEntry.Path) Then
					blnStatus = True
					objEntry = objDirectoryEntry
				End If
			End If
		Catch ex As Exception
			blnStatus = False
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenLDAPBinding")
		Finally
			' Locals are only cleared, not disposed, so the entry handed back through objEntry
			' stays usable.
			objContext = Nothing
			objDomain = Nothing
			objDirectoryEntry = Nothing
		End Try
		Return blnStatus
	End Function

	''' <summary>
	''' Returns True when usable credentials were found without asking, or when the connection
	''' dialog closed with OK or Retry. blnIsLocal receives the logon-context flag, which callers
	''' pass on to enumeration. The shared ServerEnumUserName and ServerEnumPassword fields are left
	''' holding whatever credentials were chosen.
	''' </summary>
	Public Shared Function GetBindingOptions(ByVal strDomainName As String, Optional ByRef blnIsLocal As Boolean = False, Optional parent As System.Windows.Forms.IWin32Window = Nothing) As Boolean
		Dim blnIsProfileAvailable As Boolean
		Dim blnNeedLogonCredentials As Boolean = True
		Dim blnStatus As Boolean = False
		Dim domainConnectionStatus As String = String.Empty
		Dim blnSucess As Boolean = False
		Dim frmConnectionManager As New frmConnectionManager()
		Try
			If ConnectionTable.Rows.Count > 0 Then
				If ConnectionTable.Rows.Contains(strDomainName) Then
					Dim drArray As DataRow
					drArray = ConnectionTable.Rows.Find(strDomainName)
					If drArray IsNot Nothing Then
						' Column 3 holds the user name, column 5 the connection status, and column
						' 2 a flag parsed as Boolean. Text that is not a Boolean string throws, is
						' logged, and the method returns False.
						ServerEnumUserName = drArray(3).ToString()
						domainConnectionStatus = drArray(5).ToString()
						blnSucess = CType(drArray(2).ToString(), Boolean)
						' The password is cleared so that it is always fetched again from the
						' profile store or TempProfileTable, never reused from an earlier domain.
						ServerEnumPassword = String.Empty
						' A "Connected" row avoids the prompt when its flag is True, or when both
						' a user name and a password can be found. Any other status forces the
						' fallback below.
						If string.Equals(domainConnectionStatus, "Connected")
							If Not blnSucess Then
								Call FindCredentailsOfConnectionManager(strDomainName, ServerEnumUserName, ServerEnumPassword)
								If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
									blnNeedLogonCredentials = False
								End If
							Else
								blnNeedLogonCredentials = False
							End If
						Else
							blnNeedLogonCredentials = True
						End If
					End If
				Else
					blnNeedLogonCredentials = True
				End If
			Else
				blnNeedLogonCredentials = True
			End If
			If blnNeedLogonCredentials = True Then
				' The first fallback is the logon-context flag from the connection table. When it
				' is set, an invisible bind is tried with the current identity.
				Call FindLogonContextFromConnectionTable(strDomainName, blnSucess)
				If blnSucess Then
					If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, True, processupdater.UpdaterUI) Then
						blnNeedLogonCredentials = False
					End If
				Else
					Dim strOUName  As String= String.Empty
					' Otherwise a saved profile for ServerEnumUserName supplies the password. A
					' successful bind then marks the domain "Connected" in the table.
					blnIsProfileAvailable = ProfileManagment.IsProfileExists(ServerEnumUserName)
					If blnIsProfileAvailable Then
						ServerEnumPassword = ProfileManagment.GetPasswordForProfile(ServerEnumUserName)
						If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, False, processupdater.UpdaterUI) Then
							Call UpdateConnectionTable(strDomainName, "Connected")
							blnNeedLogonCredentials = False
						End If
					End If
				End If
			End If
			' Both branches call ShowDialog(parent) the same way; when parent is Nothing the
			' dialog simply has no owner.
			If blnNeedLogonCredentials = True Then
				frmConnectionManager.DomainToProcess = strDomainName
				If parent IsNot Nothing Then
					Dim dlgRes As DialogResult = frmConnectionManager.ShowDialog(parent)
					If dlgRes = System.Windows.Forms.DialogResult.OK Then
						blnStatus = True
					ElseIf dlgRes = System.Windows.Forms.DialogResult.Retry Then
						blnStatus = True
					End If
				Else
					Dim dlgRes As DialogResult = frmConnectionManager.ShowDialog(parent)
					If dlgRes = System.Windows.Forms.DialogResult.OK Then
						blnStatus = True
					ElseIf dlgRes = System.Windows.Forms.DialogResult.Retry Then
						blnStatus = True
					End If
				End If
				' The flag is read again after the dialog closes, so blnIsLocal reflects the table
				' state at that point.
				Call FindLogonContextFromConnectionTable(strDomainName, blnSucess)
			Else
				' Without a prompt, success needs either the logon-context flag or a non-empty
				' user name and password.
				If Not blnSucess Then
					If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
						blnStatus = True
					End If
				Else
					blnStatus = True
				End If
			End If
			blnIsLocal = blnSucess
		Catch ex As Exception
			WriteToLog(Err.Number, "Domain=" & strDomainName & Space(1) & Err.Description, MODULE_NAME, "GetBindingOptions")
		Finally
			' The dialog form is disposed on every path, even when it was never shown.
			frmConnectionManager.Dispose()
		End Try
		Return blnStatus
	End Function
	
	''' <summary>
	''' Only the password is returned, because strUserName is passed ByVal. A saved profile wins
	''' over TempProfileTable, whose column 2 holds the password. If neither source matches,
	''' strPassword is left unchanged.
	''' </summary>
	Public Shared Sub FindCredentailsOfConnectionManager(strDomainName As String, strUserName As String, ByRef strPassword As String)
		Try
			If ProfileManagment.IsProfileExists(strUserName) Then
				strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
				Return
			End If
			If TempProfileTable.Rows.Count > 0 Then
				If TempProfileTable.Rows.Contains(strDomainName) Then
					Dim drRow As DataRow = TempProfileTable.Rows.Find(strDomainName)
					If drRow IsNot Nothing Then
						strPassword = drRow(2).ToString()
					End If
				End If
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindCredentailsOfConnectionManager")
		End Try
	End Sub

	Public Shared Sub UpdateConnectionTable(strDomainName As String, ConnectionState As String)
		Try
			If Not String.IsNullOrEmpty(strDomainName) Then
				If ConnectionTable.Rows.Count>0 Then
					' When the domain is not in the table, Find returns Nothing and IndexOf gives
					' -1. Rows(-1) then throws and the error is logged, so no row is added.
					Dim nIndex As Integer = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
					ConnectionTable.Rows(nIndex)("Connection Status") = ConnectionState
					' AcceptChanges commits the edit, so the row is no longer marked as modified.
					ConnectionTable.AcceptChanges()
				End If
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateConnectionTable")
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the grid from ConnectionTable. The grid is cleared first, so grid row i always
	''' pairs with the i-th selected data row.
	''' </summary>
	Public Shared Sub LoadExistingConnection(ByRef dgStore As DataGridView)
		Dim i As Integer
		Dim drRows As DataRow()
		Try
			Try
				If ConnectionTable.Rows.Count <= 0 Then
					dgStore.Rows.Clear()
					Return
				End If
				dgStore.Rows.Clear()
				drRows = ConnectionTable.Select("[Domain Name]<>" & Quotes(""))
				i = 0
				Dim dr As DataRow
				For Each dr In drRows
					dgStore.Rows.Add()
					dgStore.Rows(i).Cells("DomainName").Value = dr("Domain Name").ToString()
					dgStore.Rows(i).Cells("UserName").Value = dr("User Name").ToString()
					Dim strPassword As String = String.Empty
					' The Password cell shows whatever strPassword holds after SetPassWordChar,
					' not the raw table value.
					Call SetPassWordChar(dr("User Name").ToString(), strPassword, dr("Domain Name").ToString())
					dgStore.Rows(i).Cells("Password").Value = strPassword
					dgStore.Rows(i).Cells("ConnectionStatus").Value = dr("Connection Status").ToString()
					' Only the exact, case-sensitive text "Connected" turns the cell green. Every
					' other status, including "Not Connected", is red.
					If string.Equals(dr("Connection Status").ToString(), "Connected")
						dgStore.Rows(i).Cells("ConnectionStatus").Style.ForeColor = Color.Green
					Else
						dgStore.Rows(i).Cells("ConnectionStatus").Style.ForeColor = Color.Red
					End If
					dgStore.Rows(i).Cells("ForestName").Value = dr("Forest Name").ToString()
					i = i + 1
				Next
				dgStore.Refresh()
			Catch ex As Exception
				WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingConnection")
			End Try
		Finally
			drRows = Nothing
		End Try
	End Sub

	''' <summary>
	''' Asks for confirmation, then removes every row whose Domain Name matches. Select returns a
	''' separate array, so removing rows from the table inside the loop is safe. The grid is
	''' reloaded whether the user answers Yes or No, but not when the table is empty.
	''' </summary>
	Public Shared Sub DeleteConnectionEntry(DomainName As String, dgGrid As DataGridView)
		Dim aryRows() As DataRow
		Try
			Dim row As DataRow
			Try
				If ConnectionTable.Rows.Count <= 0 Then
					Return
				End If
				If MessageBox.Show("Do you want to delete '" & DomainName & "' from the list?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Yes Then
					aryRows = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
					Dim rw As Integer
					For rw = 0 To aryRows.Length - 1
						row = aryRows(rw)
						ConnectionTable.Rows.Remove(row)
					Next
				End If
				Call LoadExistingConnection(dgGrid)
			Catch ex As Exception
				WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteConnectionEntry")
			End Try
		Finally
			aryRows = Nothing
		End Try
	End Sub

	''' <summary>
	''' Opens the enumeration form in mode 0 as an "Add domain" dialog, and reloads the grid only
	''' when it closes with OK.
	''' </summary>
	Public Shared Sub MakeNewConnection(dgGrid As DataGridView)
		Try
			Dim frmAddConnection As New frmEnumeration()
			frmAddConnection.Text = "Add domain"
			frmAddConnection.OperationMode = 0
			If frmAddConnection.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				Call LoadExistingConnection(dgGrid)
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeNewConnection")
		End Try
	End Sub

	''' <summary>
	''' Connects the domain in the first selected grid row. Only the saved-profile branch can return
	''' True; the other branch hands off to ConnectToServer and returns False whatever happens
	''' there.
	''' </summary>
	Public Shared Function EstablishLDAPConnection(dgConnectEntries As DataGridView) As Boolean

		EstablishLDAPConnection = False
		Dim blnSucess As Boolean = False
		Dim blnNeedPrompt As Boolean = False
		Try
			processupdater.OnProcessStatusUpdate("Connecting...")
			processupdater.OnProcessStatusUpdate("Initializing connection....")
			' Shared credentials are cleared first, so a failed attempt cannot leave the previous
			' domain's user name and password in place.
			ServerEnumUserName = String.Empty
			ServerEnumPassword = String.Empty
            If dgConnectEntries.Rows.Count > 0 AndAlso dgConnectEntries.SelectedRows.Count > 0
				Dim strDomainList As String = dgConnectEntries.SelectedRows(0).Cells("DomainName").Value.ToString()
				Dim strUserName As String = dgConnectEntries.SelectedRows(0).Cells("UserName").Value.ToString()
				Dim strPassword As String = String.Empty
				If ProfileManagment.IsProfileExists(strUserName) Then
					strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
					If ADConnectionManager.MakeBinding(strDomainList, strUserName, strPassword, False, processupdater.UpdaterUI) Then
						processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainList)
						dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
						dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.BackColor = Color.Green
						ServerEnumUserName = strUserName
						ServerEnumPassword = strPassword
						processupdater.OnProcessStatusUpdate("Updating connection information....")
						Call ADConnectionManager.UpdateConnectionTable(strDomainList, "Connected")
						blnSucess = True
						EstablishLDAPConnection = True
					Else
						dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
						dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = Color.Red
					End If
				Else
					Dim drPwdRecord As DataRow
					'Check For Credentails if you link the useraccount
					Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainList, blnNeedPrompt)
					'Set the User Name
					ServerEnumUserName = strUserName

					' A TempProfileTable row for the domain overrides the user name (column 1) and
					' password (column 2). A column 3 value of "TRUE", in any letter case, sets
					' blnNeedPrompt.
					If TempProfileTable IsNot Nothing Then
						If TempProfileTable.Rows.Count > 0 Then
							drPwdRecord = TempProfileTable.Rows.Find(strDomainList)
							If drPwdRecord IsNot Nothing Then
								ServerEnumUserName = drPwdRecord(1).ToString()
								ServerEnumPassword = drPwdRecord(2).ToString()
								If String.Equals(drPwdRecord(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
									blnNeedPrompt = True
								End If
							End If
						End If
					Else
						'Check For Credentails if you link the useraccount
						Call ADConnectionManager.FindLogonContextFromConnectionTable(strDomainList, blnNeedPrompt)
					End If
					' When the flag is not set and no password is known, the user is asked for
					' one. Cancelling leaves the password empty, so ConnectToServer is then
					' skipped.
					If blnNeedPrompt = False Then
						If String.IsNullOrEmpty(ServerEnumPassword) Then
							Dim frmPwdConnect As New frmPasswordConnect(strDomainList, strUserName)
							If frmPwdConnect.ShowDialog(processupdater.UpdaterUI) = System.Windows.Forms.DialogResult.OK Then
								ServerEnumUserName = strUserName
								ServerEnumPassword = frmPwdConnect.txtPassword.Text
							End If
							frmPwdConnect.Dispose()
						End If
					End If
					' When the flag is set, ConnectToServer runs without checking the credentials.
					' Otherwise it runs only if both the user name and the password are non-empty.
					If blnNeedPrompt = False Then
						If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso Not String.IsNullOrEmpty(ServerEnumPassword) Then
							Call ConnectToServer(strDomainList, blnNeedPrompt, processupdater.UpdaterUI, dgConnectEntries)
						End If
					Else
						Call ConnectToServer(strDomainList, blnNeedPrompt, processupdater.UpdaterUI, dgConnectEntries)
					End If
					
				End If
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPConnection")
		Finally
		End Try
	End Function

	''' <summary>
	''' Fills tblADServers for one domain only when it has no rows yet. It returns True only when
	''' enumeration and save ran. Existing rows, failed binding and errors all return False.
	''' </summary>
	Public Shared Function CollectADComputersInDomain(strDomainName As String, strDatabaseName As String) As Boolean
		Dim blnSucess As Boolean = False
		Dim dcComputerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)()
		Dim blnNeedPrompt As Boolean = False
		Dim strTableNamePref As String = String.Empty
		Try
			' Backend 1 stores its tables with a "MainDB" prefix, for example
			' "MainDBtblADServers".
			If 1 = BackEndDatabase Then
				strTableNamePref = "MainDB"
			End If
			' Single quotes are doubled for the SQL literal, so "O'Neil" becomes 'O''Neil'.
			If HasData("Select * from [" & strTableNamePref & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", strDatabaseName) = False Then
				' GetBindingOptions sets the shared credentials and the logon-context flag that
				' EnumerateComputersTreeNode needs. The second HasData check repeats the first one
				' after binding.
				If GetBindingOptions(strDomainName, blnNeedPrompt) Then
					Dim strSql As String = "Select * from [" & strTableNamePref & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
					If HasData(strSql, strDatabaseName) = False Then
						dcComputerItems = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, blnNeedPrompt)
						Call SaveADComputersInDomainToDB(strDomainName, strDatabaseName, dcComputerItems)
						blnSucess = True
					End If
				Else
					' When no binding was obtained, any rows for the domain are deleted. Backends
					' other than SQL use the table name without the prefix.
					If BackEndDatabase <> DatabaseOption.SQL
						Call Zap("tblADServers", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
					Else
						Call ZapSQLTable("[" & strTableNamePref & "tblADServers]", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
					End If
					blnSucess = False
				End If
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectADComputersInDomain")
		End Try

		Return blnSucess
	End Function

	''' <summary>
	''' Appends one row per dictionary entry, with the key as host name and the value as server
	''' type. Empty keys are skipped. Backend 0 uses late-bound ADODB objects and backend 1 uses the
	''' *Ex helpers. For any other BackEndDatabase value the open flag stays False, so nothing is
	''' written.
	''' </summary>
	Public Shared Sub SaveADComputersInDomainToDB(strDomainName As String, strDatabaseName As String, dcComputerItems As Dictionary(Of String, String))
		Dim objTmpCn As Object = Nothing
		Dim objTmpRs As Object = Nothing
		Dim blnSucess As Boolean = False
		Dim blnIsOpen As Boolean = False
		Try
			If 0 = BackEndDatabase
				objTmpCn = CreateObject("ADODB.Connection")
				objTmpRs = CreateObject("ADODB.Recordset")
				blnSucess = OpenConnection(objTmpCn, strDatabaseName)
			ElseIf 1 = BackEndDatabase
				blnSucess = OpenDBConnectionEx(objTmpCn, strDatabaseName)
			End If
			If blnSucess Then
				If 0 = BackEndDatabase
					' The query "where 1=2" returns no rows but keeps the table's columns, which
					' gives an empty recordset to add new rows to without reading existing ones.
					blnIsOpen = OpenRecordSet(objTmpRs, "Select * from [tblADServers] where 1=2", objTmpCn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
				ElseIf 1 = BackEndDatabase
					blnIsOpen = OpenRecordsetEx(objTmpCn, objTmpRs, "Select * from [MainDBtblADServers] where 1=2")
				End If
				If blnIsOpen Then
					For Each strKey As String In dcComputerItems.Keys
						Dim strOSType As String = String.Empty
						dcComputerItems.TryGetValue(strKey, strOSType)
						If Not String.IsNullOrEmpty(strKey) Then
							objTmpRs.Addnew()
							objTmpRs("Domain Name") = strDomainName
							objTmpRs("Host Name") = strKey
							objTmpRs("Server Type") = strOSType
							objTmpRs.Update()
						End If
					Next
				End If
				If 0 = BackEndDatabase
					CloseRecordset(objTmpRs, True)
				Else
					CloseRecordsetEx(objTmpRs)
				End If
				blnIsOpen = False
			End If
			If 0 = BackEndDatabase
				CloseConnection(objTmpCn)
			Else
				CloseDBConnectionEx(objTmpCn)
			End If
			' After the explicit closes, both flags are False when CloseReportDbObjects runs.
			' After an exception, they still show what had been opened.
			blnSucess = False
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputersInDomainToDB")
		Finally
			CloseReportDbObjects(objTmpCn, objTmpRs, blnSucess, blnIsOpen)
			If objTmpCn IsNot Nothing Then
				objTmpCn = Nothing
			End If
			If objTmpRs IsNot Nothing Then
				objTmpRs = Nothing
			End If
		End Try
	End Sub
End Class
