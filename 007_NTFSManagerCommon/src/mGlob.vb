' Holds constants, shared state and helpers used across the program: names of data files and
' database sections, path lookups, account-name checks, Win32 shell and window declarations, and
' ADO data access. CommonAppDataPath, CommonUserDataPath and CommonApplicationPath read their
' values lazily from install-state and configuration helpers and cache them in private fields.
' After that the cached value is returned until a setter replaces it. The data helpers follow an
' open, use, close pattern. OpenConnection and OpenRecordSet create ADO objects for a Jet
' database, and HasData, Zap and AddRows build on them. HasData switches to the Ex routines when
' the backend setting is not MDB. Several helpers log errors through WriteToLog and return False
' or an empty result, while AddRows leaves errors to its caller.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Security
Imports NTFSManagerCommon.PermissionManagerinfo
Imports System.Windows.Forms
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Partial Public Module mGlob
	'Declarations.
	Private Const MODULE_NAME As String = "NTFSMANAGER-Main-mGlob"
	''' <summary>
	''' ADO execute option telling the provider the command returns no rows; Zap passes it so
	''' Execute builds no recordset for the delete.
	''' </summary>
	Public Const adExecuteNoRecords As Short = &H80S
	''' <summary>
	''' Message number for SHAppBarMessage that asks for the taskbar's position in the APPBARDATA
	''' structure.
	''' </summary>
	Public Const ABM_GETTASKBARPOS As Short = 5
	''' <summary>
	''' Buffer length in characters for paths; ActivateDlg sizes its path buffer with it.
	''' </summary>
	Public Const MAX_PATH As Short = 260
	Public Const EVAL_RECORD_COUNT As Long = 10
	Public Const TV_FIRST As Short = &H1100S
	''' <summary>
	''' Tree-view message that returns the handle of the tree's tool tip window: TV_FIRST
	''' (&amp;H1100) plus 25 gives &amp;H1119.
	''' </summary>
	Public Const TVM_GETTOOLTIPS As Int32 = (TV_FIRST + 25)
	''' <summary>
	''' Index for GetWindowLong that reads the window style; masking the result with WS_DISABLED
	''' tells whether the window is disabled.
	''' </summary>
	Public Const GWL_STYLE As Short = (-16)
	Public Const WS_DISABLED As Int32 = &H8000000
	Public Const SHARES_ENUMERATION_TABNAME As String = "Reports-Enumeration-Shares"
	Public Const USERGROUP_ENUMERATION_TABNAME As String = "Reports-Enumeration-UserGroups"
	Public Const ALL_SUBFOLDERS As String = "All"
	Public Const NOT_APPLICABLE As String = "Not Applicable"
	''' <summary>
	''' Folder-browser flag limiting the dialog to file-system folders, used by ActivateDlg.
	''' </summary>
	Public Const BIF_RETURNONLYFSDIRS As Short = &H1S
	Public Const VersionNumber As String = "2.2"
	''' <summary>
	''' Built at compile time from VersionNumber, so changing VersionNumber also changes the
	''' caption.
	''' </summary>
	Public Const DefaultCaption As String = "NTFS Security Manager v" & VersionNumber
	Public Const CopyRight As String = "Copyright © 2012-2013 Pelvera Software Systems Private Limited. All Rights Reserved."
	Public Const SEPERATOR As String = "*$^&@"
	Public Const PROFILE_SETTINGS As String = "ProfileDetails.xml"
	Public Const SQL_SERVER_SETTINGS As String = "DatabaseDetails.xml"
	Public Const CONFIG_FILE As String = "NTFSAuditorConfiguration.xml"
	Public Const SCHEDULER_NAME As String = "NTFSAuditorSchedule.exe"
	Public Const NTFS_AUDITOR As String = "NTFSSecurityManager"
	Public Const MAIN_DB As String = "MainDB"
	Public Const INFO_DB As String = "Info"
	Public Const DOM_DB As String = "Dom"
	Public Const RES_DB As String = "Resource"
	Public Const BR_DB As String = "BR"
	''' <summary>
	''' Aliases INFO_DB, so both names resolve to the same database section.
	''' </summary>
	Public Const TEMPSCH_DB As String = INFO_DB
	Public Const ENUMERATOR_DB As String = "Enumeration"
	Public Const EVAL_DB As String = "Eval"
	Public Const POWER_DB As String = "PowerSearch"
	Public Const PERMISSION_DB As String = "PermissionManager"
	Public Const ViewReport_DB As String = "ViewReport"
	Public Const SELECT_SERVER As String = "--SELECT A WORKSTATION--"
	Public Const SELECT_DC As String = "--SELECT A DC--"
	Public Const DC_KEY As String = "DC"
	Public Const WK_KEY As String = "WKC"
	Public Const DC_TEXT As String = "Domain Controllers"
	Public Const WK_TEXT As String = "Servers/Workstations"
	Public Const SHARE_TAG As String = "#SHARE#"
	Public Const USER_TAG As String = "#USER_NAME#"
	Public Const SCANPROFILE_ROOT As String = "SCANROOT"
	Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
	Public Const ROOT_SCAN As String = "rootscan"
	Public Const EMPTY_PROFILE As String = "<No Profile found.>"
	Public Const COMMA As String = ","
	Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
	Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
	Public Const DATABASE_DETAILS As String = "Database Details"
	Public Const SQL_DATABASE As String = "SQL"
	Public Const MDB_DATABASE As String = "MDB"
	Public Const SCHEDULE_DETAILS As String = "Schedules.XML"
	Public Const SCHEDULE_PROFILE As String = "Schedules"
	Public Const SCHEDULES As String = "Database Details"
	Public Const REPORT_ID As String = "Report255"
	Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
	Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"
	Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
	Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"
	Public Const POWER_SEARCH As String = "Power Search"
	Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"
	Public Const PERMISSION_MANAGER As String = "Permission Manager"
	Public Const PERMISSION_MANAGER_DB As String = "PermissionManager.dat"
	Public Const APPDATA_FOLDER As String = "NTFS Security Manager 2.x"
	Public Const NTFS_AUDITOR_APP_PATH As String = "Pelvera\NTFS Security Manager\2.x"
	Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"
	Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
	Public Const SCANPROF_USER As String = "SCPRUSER"

	Public Const GStr_MsgCap As String = "NTFS Security Manager"
	Public Const gstrMsgCap As String = "NTFS Security Manager"
	Public Const gstrProductLongName As String = "NTFS Security Manager"
	Public Const gstrProductShortName As String = "NTFSSecurityManager"

	''' <summary>
	''' A variable rather than a constant, so unlike the names above it can be changed at run time.
	''' </summary>
	Public PRODUCT_NAME As String = "NTFS Security Manager"
	Public Const CONTACT As String = "Email: support@vendor.example   Web: www.vendor.example"
	Public shareEnum As New PermissionManagerinfo.ShareCollection
	Public gSource As String
	Public ReportName As String
	Public TreeLastRefreshed As Date
	Public GI_ActiveWindows As Short      ' var. used to hold no of windows currenlty open.
	Public Processing As Boolean
	Public glNumLicenses As Integer
	Public isReportCancelled As Boolean

	Public IsFirstTimeLoad As Boolean = False

	Private _TextBuffer As String = String.Empty

	Public Const BYDATE As String = "By Date"
	Public Const ByREPORT As String = "By reports"
	Public Const STEP1 As String = "This is testing process"
	Public Const STEP2 As String = Nothing
	Public Const STEP3 As String = Nothing
	Public Const STEP4 As String = Nothing
	Public Const STEP5 As String = Nothing
	Public Const DESCSTEP1 As String = Nothing
	Public Const DESCSTEP2 As String = Nothing
	Public Const DESCSTEP3 As String = Nothing
	Public Const DESCSTEP4 As String = Nothing
	Public Const DESCSTEP5 As String = Nothing

	Public Event test As testEventHandler

	Public strmailsubject As String = String.Empty
	Public strfromaddress As String = String.Empty
	Public strmailbody As String = String.Empty
	Public strmailserver As String = String.Empty

	Private _IsInputAlreadyGiven As Boolean
	Private _StopMerge As Boolean
	Private _IsSearchReport As Boolean = False

	Public Const NTFS_MDB_DOMAIN_QUERY As String = "Select * from [tblDomains]"
	Public Const NTFS_MDB_COMPUTER_QUERY As String = "Select * from [tblServers]"

	Public gVssEvalType As VSSEvalType
	Public GB_FullVersion As Boolean
	Public gStr_EvalMesg As String
	Public gstrCustomerName As String
	Public gstrLicenseDescription As String
	Public gstrLicenseDisplayName As String
	Public gstrLicenseType As String
	Public Const gStr_EvalRequest As String = " Please purchase the product to activate all features. Thank you for evaluating NTFSSecurityManager."
	Public GStr_EvalExpMesg As String
	Public giMaxEvalDays As Short
	Public giNthEvalDay As Short
	Public gblnEvalExpired As Boolean
	Public blnIsPathChanged As Boolean = False
	Public GB_IsCorporate As Boolean
	Public iEnumerationMode As Integer = 0
	Public iLastlogonFilterDate As Integer = 30
	Public blnIncludeLastlogonFilterDate As Boolean = True

	''' <summary>
	''' Backing fields for the path properties below; an empty value means "not looked up yet".
	''' </summary>
	Private _CommonAppDataPath As String
	Private _CommonUserDataPath As String
	Private _CommonApplicationPath As String
	Private _ConfigurationFilePath As String

	''' <summary>
	''' ANSI declaration of the shell launch call; a return value above 32 means the launch
	''' succeeded.
	''' </summary>
	Public Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
	Private Declare Ansi Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer
	Public Declare Ansi Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BrowseInfo) As Integer
	Public Declare Ansi Sub CoTaskMemFree Lib "ole32.dll" (ByVal hMem As Integer)
	Public Declare Ansi Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer
	''' <summary>
	''' Passing 0 as the handle releases the lock so the window repaints again.
	''' </summary>
	Public Declare Ansi Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
	Public Declare Ansi Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
	''' <summary>
	''' Two SendMessage overloads differ only in the lParam type, so the argument's type picks which
	''' one is called.
	''' </summary>
	Public Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
	Public Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer
	Public Declare Ansi Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
	Public Declare Ansi Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
	Public Declare Ansi Function ReleaseCapture Lib "user32" () As Integer
	Public Declare Ansi Function HideCaret Lib "user32" (ByVal hwnd As Integer) As Integer
	Public Declare Ansi Function ShowCaret Lib "user32" (ByVal hwnd As Integer) As Integer

	''' <summary>
	''' Lets a report tree show its tool tips (the tree's tool tip window, TVM_GETTOOLTIPS above).
	''' </summary>
	Public Sub EnableTreeviewTooltips(ByVal tvw As TreeView)
		tvw.ShowNodeToolTips = True
	End Sub

	<DllImport("shell32.dll", EntryPoint:="SHGetFolderPath")> _
	Private Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal pszPath As StringBuilder) As Integer
	End Function

	''' <summary>
	''' DsGetDcName returns its result in a buffer allocated by the network API, which has to be
	''' released with NetApiBufferFree declared below.
	''' </summary>
	<DllImport("Netapi32.dll", EntryPoint:="DsGetDcName", CharSet:=CharSet.Unicode)> _
	Private Function DsGetDcName(ByVal ComputerName As String, ByVal DomainName As String, ByVal DomainGuid As Integer, ByVal SiteName As String, ByVal Flags As DsGetDcFlagsEnum, ByRef pDomainControllerInfo As IntPtr) As Integer
	End Function

	<DllImport("Netapi32.dll", EntryPoint:="NetApiBufferFree")> _
	Private Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
	End Function

	''' <summary>
	''' The three flag properties below wrap module fields, so one value is shared by every caller
	''' in the process.
	''' </summary>
	Public Property IsSearchReport() As Boolean
		Get
			Return _IsSearchReport
		End Get
		Set(ByVal value As Boolean)
			_IsSearchReport = value
		End Set
	End Property
	Public Property StopMerge() As Boolean
		Get
			Return _StopMerge
		End Get
		Set(ByVal value As Boolean)
			_StopMerge = value
		End Set
	End Property
	Public Property IsInputAlreadyGiven() As Boolean
		Get
			Return _IsInputAlreadyGiven
		End Get
		Set(ByVal value As Boolean)
			_IsInputAlreadyGiven = value
		End Set
	End Property
	Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
		Try
			HasInvalidAccountNameChars = False
			With strAccountName
				If .IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
					Return False
				End If
			End With
			HasInvalidAccountNameChars = True
		Catch obex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HasInvalidAccountNameChars")
		End Try
	End Function

	''' <summary>
	''' Accepts only "domain\login" with exactly one backslash, a non-empty part on each side, no
	''' space next to the backslash, a login other than ".", no character rejected by
	''' HasInvalidAccountNameChars, and a login that differs from the domain. Examples: "CORP\alice"
	''' is valid. "CORP\CORP" is rejected because both parts match. "\alice" is rejected because the
	''' backslash is at index 0. "CORP\a\b" is rejected because it has two backslashes.
	''' </summary>
	Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
		Dim strDomain As String, strLoginName As String
		Dim slash As Short
		Try
			IsValidAccountName = False
			' Outer spaces are removed first, so " CORP\alice " is checked as "CORP\alice".
			strAccountName = Trim(strAccountName)
			slash = strAccountName.IndexOf("\")
			' A slash index below 1 means either no backslash (-1) or an empty domain (0). A
			' backslash in the last position means an empty login.
			If String.IsNullOrEmpty(strAccountName) OrElse slash < 1 OrElse slash = strAccountName.Length - 1 Then
				Exit Function
			End If
			strDomain = strAccountName.Substring(0, slash)
			strLoginName = strAccountName.Substring(slash + 1)
			' Spaces around the backslash, as in "CORP \alice", make the name invalid rather than
			' being trimmed away.
			If strDomain.EndsWith(Space(1)) OrElse strLoginName.StartsWith(Space(1)) Then
				Exit Function
			End If
			strLoginName = Trim(strDomain) & "\" & Trim(strLoginName)
			' Compares the text before the first backslash with the text after the last one.
			' Because only one backslash is allowed, these are the domain and the login.
			If strLoginName.IndexOf("\") <> strLoginName.LastIndexOf("\") OrElse strLoginName.Substring(strLoginName.IndexOf("\") + 1) = "." OrElse HasInvalidAccountNameChars(strLoginName) = True OrElse Mid(strLoginName, 1, InStr(1, strLoginName, "\") - 1) = Mid(strLoginName, InStrRev(strLoginName, "\") + 1) Then
				Exit Function
			Else
				IsValidAccountName = True
			End If
		Catch obex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNamer")
			IsValidAccountName = False
			Exit Function
		End Try
	End Function


#Region "Common Data model "
	''' <summary>
	''' Shows msg as a plain rectangular tip on wnd with the given icon and title. With ShowAlways
	''' off, the tip appears only while the owning form is active. Failures are logged rather than
	''' raised.
	''' </summary>
	Public Sub ShowTip(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon)
		Try
			With infotip
				.OwnerDraw = False
				.ToolTipIcon = icon
				.ToolTipTitle = title
				.ShowAlways = False
				.IsBalloon = False
				.BackColor = Drawing.Color.AliceBlue
				.Show(msg, wnd)
			End With
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowTip")
		End Try
	End Sub

	''' <summary>
	''' Starts at 0 and is shared process-wide like the other module members.
	''' </summary>
	Public Property EvalRestrictioncount() As Integer = 0

#End Region

	Private mTestEventHandler As New testEventHandler(AddressOf OnTestEvent)
	Private mShowTipsHandler As New ShowTips(AddressOf OnShowTips)
	Private _MessageBuffer As String = String.Empty

	Public Property ConfigurationFilePath() As String
		Get
			' The getter rebuilds the path from CommonAppDataPath on every read, so a value given
			' through the setter is replaced at the next read.
			_ConfigurationFilePath = Path.Combine(CommonAppDataPath, CONFIG_FILE)
			Return _ConfigurationFilePath
		End Get
		Set(ByVal value As String)
			_ConfigurationFilePath = value
		End Set
	End Property

	Public Property CommonAppDataPath() As String
		Get
			' Looked up once and cached. If the lookup returns an empty string, it is repeated on
			' each read.
			If String.IsNullOrEmpty(_CommonAppDataPath) Then
				_CommonAppDataPath = RetrieveDataFromInstallState("ProgramData")
			End If
			Return _CommonAppDataPath
		End Get
		Set(ByVal value As String)
			_CommonAppDataPath = value
		End Set
	End Property

	Public Property CommonUserDataPath() As String
		Get
			If String.IsNullOrEmpty(_CommonUserDataPath) Then
				' Filled from the same configuration lookup as CommonApplicationPath, but each
				' property keeps its own cached copy.
				_CommonUserDataPath = RetrieveDataFromConfiguration()
			End If
			Return _CommonUserDataPath
		End Get
		Set(ByVal value As String)
			_CommonUserDataPath = value
		End Set
	End Property

	Public Property CommonApplicationPath() As String
		Get
			If String.IsNullOrEmpty(_CommonApplicationPath) Then
				_CommonApplicationPath = RetrieveDataFromConfiguration()
			End If
			Return _CommonApplicationPath
		End Get
		Set(ByVal value As String)
			_CommonApplicationPath = value
		End Set
	End Property

	''' <summary>
	''' Joins the configured folder and the file name, adding a backslash only when the folder lacks
	''' one. For example, "C:\Data" and "x.xml" give "C:\Data\x.xml". The configuration is read
	''' again on each call, not taken from the cached properties.
	''' </summary>
	Public Function CurrentPath(Optional ByRef AStr_FileName As String = "", Optional ByVal IncludeBackSlash As Boolean = True) As String
		If IncludeBackSlash Then
			CurrentPath = RetrieveDataFromConfiguration() & IIf(Not Right(RetrieveDataFromConfiguration(), 1) = "\", "\", "") & AStr_FileName
		Else
			' Without the separator the name is appended directly, so "C:\Data" and "x.xml" give
			' "C:\Datax.xml".
			CurrentPath = RetrieveDataFromConfiguration() & AStr_FileName
		End If
	End Function

	Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
		If IncludeBackSlash Then
			' Same joining rule as CurrentPath, but based on the folder the executable started
			' from.
			ProgramFilePath = Application.StartupPath & IIf(Not Right(Application.StartupPath, 1) = "\", "\", "") & AStr_FileName
		Else
			ProgramFilePath = Application.StartupPath & AStr_FileName
		End If
	End Function

	''' <summary>
	''' Replaces a database null with the default ("" unless given). Nothing is not DBNull, so it is
	''' returned unchanged.
	''' </summary>
	Public Function Nvl(ByVal AData As Object, Optional ByRef AStr_Default As String = "") As Object
		If IsDBNull(AData) Then
			Nvl = AStr_Default
		Else
			Nvl = AData
		End If
	End Function

	Public Function Quotes(ByVal Data As Object) As String
		' Doubles each single quote and wraps the result in single quotes, turning O'Neil into
		' 'O''Neil' for use as an SQL text literal.
		Quotes = "'" & Replace(CStr(Data), "'", "''") & "'"
	End Function

	Public Function ToAscii(ByRef strIn As String) As String
		ToAscii = ConvertString(strIn, mVariables.ConversionEnum.FromUniCode)
	End Function

	Public Function ToUnicode(ByRef strIn As String) As String
		ToUnicode = ConvertString(strIn, mVariables.ConversionEnum.ToUnicode)
	End Function

	''' <summary>
	''' Opens the shell folder picker owned by hWindow and returns the chosen folder as a string, or
	''' "" when the dialog is cancelled.
	''' </summary>
	Public Function ActivateDlg(ByRef hWindow As Integer) As Object
		Dim iNull As Short
		Dim lpIDList As Integer
		Dim sPath As String = ""
		Dim udtBI As BrowseInfo

		udtBI.hWndOwner = hWindow
		udtBI.ulFlags = BIF_RETURNONLYFSDIRS
		lpIDList = SHBrowseForFolder(udtBI)
		If lpIDList <> 0 Then
			' Pre-fills a MAX_PATH buffer of null characters for the API to write into.
			sPath = New String(Chr(0), MAX_PATH)
			SHGetPathFromIDList(lpIDList, sPath)
			' The item list returned by the browse dialog is shell-allocated and freed here once
			' the path has been read from it.
			CoTaskMemFree(lpIDList)
			' The path ends at the first null character; everything after it is leftover buffer.
			iNull = InStr(sPath, vbNullChar)
			If iNull <> 0 Then
				sPath = Left(sPath, iNull - 1)
			End If
		End If
		ActivateDlg = sPath
	End Function

	''' <summary>
	''' Returns True when the query yields at least one row. It uses ADO with a forward-only,
	''' read-only cursor for an MDB backend, or the Ex connection routines otherwise. If the
	''' connection or recordset cannot be opened, the result keeps its default of False.
	''' </summary>
	Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

		Dim objConnection, objRs As Object

		If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
			objConnection = CreateObject("ADODB.Connection")
			objRs = CreateObject("ADODB.Recordset")

			If OpenConnection(objConnection, AStr_DbFullName) Then
				If OpenRecordSet(objRs, AStr_Query, objConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly) Then
					HasData = Not objRs.EOF
					CloseRecordset(objRs, True)
				End If
				CloseConnection(objConnection)
			End If
		Else
			If OpenDBConnectionEx(objConnection, AStr_DbFullName) Then
				If OpenRecordsetEx(objConnection, objRs, AStr_Query) Then
					HasData = Not objRs.EOF
					CloseRecordsetEx(objRs)
				End If
				CloseDBConnectionEx(objConnection)
			End If
		End If

L0:
		' Closing for whichever backend is selected. This runs after the normal path as well, so
		' the close routines receive objects that the branch above has already closed.
		If objRs IsNot Nothing Then
			If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
				CloseRecordset(objRs, True)
			Else
				CloseRecordsetEx(objRs)
			End If
		End If

		If objConnection IsNot Nothing Then
			If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
				CloseConnection(objConnection)
			Else
				CloseDBConnectionEx(objConnection)
			End If
		End If
		Exit Function
		WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
		Resume L0
	End Function

	''' <summary>
	''' Deletes rows from the table in the Jet database, using OpenConnection. astrCondition is
	''' appended verbatim after Where, and an empty condition removes every row. Returns True on
	''' success. On any error it closes the connection and returns False.
	''' </summary>
	Public Function Zap(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
		On Error GoTo L0
		Dim Lobj_Connection As Object = CreateObject("ADODB.Connection")
		Call OpenConnection(Lobj_Connection, Astr_DbName)
		Lobj_Connection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
		Call CloseConnection(Lobj_Connection)
		Return True
L0:
		Call CloseConnection(Lobj_Connection)
		Return False
	End Function
	'
	' *******************************************************************************
	'   <summary>
	'      This function pads a string made out of the input parmaeter with
	'      a character passed.
	'   </summary>
	'
	'   <parameter name="aInfo" type="ByVal">The string to be padded.</parameter>
	'
	' *******************************************************************************
	Public Function Pad(ByVal aInfo As Object, ByVal aiResultWidth As Short, Optional ByVal astrAddCharacter As String = " ") As String
		' Appends the fill character until the text is longer than the target width, then cuts it
		' to exactly aiResultWidth. For example, "ab" padded to 5 becomes "ab   ". Text already
		' longer than the width is truncated, so "abcdef" padded to 4 gives "abcd".
		Dim liCounter As Short
		Dim liStringLen As Short
		Dim lstrTemp As String

		lstrTemp = CType(aInfo, String)
		liStringLen = Len(lstrTemp)
		For liCounter = liStringLen To aiResultWidth
			lstrTemp = lstrTemp & astrAddCharacter
		Next
		Pad = Microsoft.VisualBasic.Left(lstrTemp, aiResultWidth)
	End Function
	' *******************************************************************************
	'   <summary>
	'      This function opens an ADO connection.
	'   </summary>
	'
	'   <parameter name="objConnection" type="ByRef">The connection object.</parameter>
	'   <parameter name="strDatabaseName" type="ByVal">The name of the database.</parameter>
	'
	' *******************************************************************************
	Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
		On Error GoTo OpenConnection_Err

		OpenConnection = False

		' A caller may pass Nothing and receive a new connection through the ByRef parameter. The
		' caller then owns it and must close it, for example with CloseConnection.
		If objConnection Is Nothing Then objConnection = CreateObject("ADODB.Connection")

		If objConnection IsNot Nothing Then
			With objConnection
				' The provider is fixed to Jet 4.0, so strDatabaseName is opened as an Access
				' database path.
				.Provider = "Microsoft.Jet.OLEDB.4.0"
				.Open(strDatabaseName)
			End With
			OpenConnection = True
		End If
OpenConnection_Exit:
		Exit Function

OpenConnection_Err:
		OpenConnection = False
		WriteToLog(Err.Number, Err.Description, "mGlob", "NTFSManagerMain-OpenConnection")
		Resume OpenConnection_Exit
	End Function
	' *******************************************************************************
	'   <summary>
	'      This function opens an ADO recordset.
	'   </summary>
	'
	'   <parameter name="aObjRs" type="ByRef">The recordset object.</parameter>
	'   <parameter name="AStr_Query" type="ByVal">The SQL string.</parameter>
	'   <parameter name="aObjCn" type="ByVal">The connection object.</parameter>
	'   <parameter name="AE_CursorType" type="ByVal">The cursor type - defaulted to adOpenDynamic.</parameter>
	'   <parameter name="AE_LockType" type="ByVal">The lock type - defaulted to adLockPessimistic.</parameter>
	'
	' *******************************************************************************
	Public Function OpenRecordSet(ByRef aObjRs As Object, ByVal AStr_Query As String, ByVal aObjCn As Object, _
		   Optional ByVal AE_CursorType As CursorTypeEnum = CursorTypeEnum.adOpenDynamic, _
		   Optional ByVal AE_LockType As LockTypeEnum = LockTypeEnum.adLockPessimistic) As Boolean

		On Error GoTo OpenRecordSet_Err

		' The result starts as True and is set to False only in the error handler.
		OpenRecordSet = True

		' Like OpenConnection, a Nothing argument is replaced by a new object returned through the
		' ByRef parameter.
		If aObjRs Is Nothing Then aObjRs = CreateObject("ADODB.Recordset")

		If Not aObjRs Is Nothing Then
			With aObjRs
				.LockType = AE_LockType
				.CursorType = AE_CursorType
				' Cursors are always client-side, so the full result is fetched into the recordset
				' when it opens.
				.CursorLocation = CursorLocationEnum.adUseClient

				.ActiveConnection = aObjCn
				.Open(AStr_Query)
			End With
		End If

		Exit Function

OpenRecordSet_Err:
		OpenRecordSet = False
		WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenRecordset")
		Exit Function
	End Function

	' *******************************************************************************
	'   <summary>
	'      Adds rows to a table of the Jet file (blnMDB), or to the open SQL Server recordset
	'      aObjRs. A row holds the values of strFields in their order and may stop short of
	'      them. Errors go to the caller.
	'   </summary>
	' *******************************************************************************
	Public Sub AddRows(ByVal blnMDB As Boolean, ByVal strDatabaseName As String, ByVal strTable As String, ByVal strFields() As String, ByVal varRows As List(Of Object()), ByVal aObjRs As Object)
		' A Jet connection is opened here only for the MDB case. The Finally block closes it even
		' when adding a row fails.
		Dim objConnection As Object = Nothing
		Try
			If blnMDB Then
				objConnection = CreateObject("ADODB.Connection")
				objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabaseName)
				aObjRs = CreateObject("ADODB.Recordset")
				' The Where 1=2 filter returns no rows, giving an empty recordset with the table's
				' columns that is open for AddNew. The recordset is created locally; since aObjRs
				' is ByVal, the caller's variable is not replaced.
				aObjRs.Open("Select * from [" & strTable & "] where 1=2", objConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
			End If
			For Each varRow As Object() In varRows
				aObjRs.AddNew()
				' Values are mapped to strFields by position. A row shorter than strFields leaves
				' the remaining fields unset, while a longer row runs past the end of strFields
				' and raises an error.
				For i As Integer = 0 To UBound(varRow)
					aObjRs.Fields(strFields(i)).Value = varRow(i)
				Next
				' Each row is saved as soon as its values are set, so a failure midway keeps the
				' rows already updated.
				aObjRs.Update()
			Next
			' Only the locally opened recordset is closed here. In the SQL Server case the
			' caller's recordset stays open.
			If blnMDB Then aObjRs.Close()
		Finally
			If objConnection IsNot Nothing Then objConnection.Close()
		End Try
	End Sub
End Module
