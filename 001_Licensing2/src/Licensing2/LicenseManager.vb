Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography

Namespace Licensing2
	
	
	''' <summary>
	''' Holds licensing state for one data path. ReadLicenseFile and LoadKeyFile fill the sLStr key
	''' list and the flags from the encrypted license file. IsValid combines these with AppConfig
	''' state. LoadLicenseData and RefreshLicenseData copy values returned by
	''' AppConfig.ProcessLicense into the ms fields that the read-only properties expose. Most
	''' settings live in AppConfig, which is reached through its type name, so every instance sees
	''' the same owner, paths and status.
	''' </summary>
	Public Class LicenseManager
		
		''' <summary>
		''' Holds the count that ReadLicenseFile returns from the count item. IsKeyUsable accepts
		''' only keys whose decoded use count is below it, so while it is 0 a key needs a negative
		''' use count to pass.
		''' </summary>
		Private iLicValid As Short
		''' <summary>
		''' Holds the use count decoded from the first stored key by ValidateStoredKeys.
		''' AttemptCount becomes this value plus one, and RefreshLicenseData resets it to 0.
		''' </summary>
		Private iWin2KValid As Short
		''' <summary>
		''' Set by a count item and cleared by an unregistered item, so whichever of the two comes
		''' last in the file decides AppConfig.IsRegistered.
		''' </summary>
		Private b_Win2KUsed As Boolean
		''' <summary>
		''' Keys are stored from index 1, because ReDim Preserve sLStr(iLNum) leaves index 0 unused.
		''' </summary>
		Private sLStr() As String
		''' <summary>
		''' Number of keys in sLStr. ReadLicenseFile stops adding keys at 25000, and
		''' ValidateStoredKeys does nothing at or above that count.
		''' </summary>
		Private iLNum As Short
		''' <summary>
		''' Set by a flag item or by an unlimited count in the license file; no shown code clears
		''' it.
		''' </summary>
		Private bCorrupted As Boolean
		Private sCompType As String
		Private sCustUserName As String
		Private iCustCount As Short
		Private bCustCount As Boolean
		Private sCustCoName As String
		Public Tag As String
		''' <summary>
		''' Full license file path built by SetDataPath. While it is unset, File.Exists returns
		''' False, so both file readers return early.
		''' </summary>
		Private sLicFPath As String
		Private msKind As String
		Private msEdition As String
		Private msChannel As String
		Private msProductName As String
		Private msSupportUrl As String
		Private moRegisterForm As RegisterForm
		''' <summary>
		''' Receives the value written to Token.
		''' </summary>
		Private mCustomPath As ActivationForm
		Private msProductKey As String
		Private msProductCode As String
		Private msUserCode As String
		Private msPlatformCode As String
		Private msCustomerCode As String
		Private miKeyCount As Short
		Private msTimestamp As String
		Private msServerId As String
		Private msServerKey As String
		Private msExpiryDate As String
		Private msSpare As String
		Private msCode As String
		Private msInstallKey As String
		Private msRegisterKey As String
		Private msContactInfo As String
		Private msNotice As String
		
		''' <summary>
		''' ANSI Win32 call that writes the system folder into the supplied buffer and returns the
		''' number of characters written.
		''' </summary>
		Private Declare Function GetSystemDirectory Lib "kernel32"  Alias "GetSystemDirectoryA"(ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
		
		Public Event StateChanged As StateChangedHandler
		
		''' <summary>
		''' Writes the current local time as a stamp into the license file through
		''' AppConfig.ProcessLicense with the save command. It returns True on success; on any error
		''' it shows the error text in a message box titled from AppConfig.Title and falls out at
		''' L0, returning False.
		''' </summary>
		Private Function SaveActivationStamp() As Boolean
			On Error GoTo L0
			Dim sStamp As String
			Dim iErr As Integer
			' Month, day, hour, minute and second are each prefixed with PadChar and cut to their
			' two rightmost characters, so with a one-character PadChar 7 becomes PadChar followed
			' by 7 while 12 stays 12. The year is used in full.
			sStamp = StringTable.KeyMarker() & Right(StringTable.PadChar() & CStr(DatePart(DateInterval.Month, Now)), 2) & StringTable.DateSeparator() & Right(StringTable.PadChar() & CStr(DatePart(DateInterval.Day, Now)), 2) & StringTable.DateSeparator() & CStr(DatePart(DateInterval.Year, Now)) & StringTable.DateTimeSeparator() & Right(StringTable.PadChar() & CStr(DatePart(DateInterval.Hour, Now)), 2) & StringTable.TimeSeparator() & Right(StringTable.PadChar() & CStr(DatePart(DateInterval.Minute, Now)), 2) & StringTable.TimeSeparator() & Right(StringTable.PadChar() & CStr(DatePart(DateInterval.Second, Now)), 2) & StringTable.StampSuffix()
			AppConfig.ProcessLicense(StringTable.SaveCommand(), StringTable.SaveSection(), sLicFPath, "", "", sStamp, "", "", "", "", "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "")
			Return True
L0:
			iErr = Err.Number
			MsgBox(Err.Description, MsgBoxStyle.Information, AppConfig.Title & StringTable.SaveErrorTitle())
		End Function
		
		''' <summary>
		''' Returns True only when the key count is below 25000, every stored key passes IsKeyUsable
		''' and the stamp was saved; any failure leaves the default False.
		''' </summary>
		Private Function ValidateStoredKeys() As Boolean
			Dim i As Short
			If iLNum < 25000 Then
				If iLNum <> 0 Then
					For i = 1 To iLNum
						If Not IsKeyUsable(sLStr(i)) Then
							Exit Function
						End If
					Next
					' Only the first key's use count is kept. With no keys, iWin2KValid keeps its
					' current value, so after a reset AttemptCount becomes 0 + 1 = 1.
					AppConfig.DecodeKey(sLStr(1), StringTable.KeyContext(), iWin2KValid, 0, 0, 0, 0)
				End If
				' The stamp is written even when there are no stored keys.
				If Not SaveActivationStamp() Then
					Exit Function
				End If
				AppConfig.AttemptCount = CShort(iWin2KValid + 1)
				ValidateStoredKeys = True
			End If
		End Function
		
		''' <summary>
		''' Reads the license file line by line, decrypts each line on its own and appends every
		''' line containing the key-line marker to sLStr. It returns False when the file is missing
		''' or an error occurs.
		''' </summary>
		Private Function LoadKeyFile() As Boolean
			On Error GoTo L0
			Dim sLine As String
			Dim sKey As String
			Dim iErr As Integer
			If Not File.Exists(sLicFPath) Then
				Exit Function
			End If
			' Uses file number 1, the same number ReadLicenseFile uses.
			FileOpen(1, sLicFPath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
			Do While Not EOF(1)
				sLine = LineInput(1)
				sKey = AppConfig.Decrypt(1, sLine)
				If (sKey <> "") And InStr(sKey, StringTable.KeyLineMarker()) Then
					' Keeps the 22 characters starting at position 9, dropping an 8-character
					' prefix. There is no 25000 cap here.
					sKey = Mid(sKey, 9, 22)
					iLNum = iLNum + 1
					ReDim Preserve sLStr(iLNum)
					sLStr(iLNum) = sKey
				End If
				sLine = ""
				sKey = ""
			Loop
			FileClose(1)
			Return True
L0:
			iErr = Err.Number
			MsgBox(Err.Description, MsgBoxStyle.Information, AppConfig.Title & StringTable.LoadErrorTitle())
		End Function
		
		''' <summary>
		''' Decodes the key with AppConfig.DecodeKey into a use count, two flags, a day count and a
		''' remaining value. The key is considered only if the use count is below iLicValid and both
		''' flags are below 2.
		''' </summary>
		Private Function IsKeyUsable(ByVal sKey As String) As Boolean
			Dim iUsed As Short
			Dim lDays As Integer
			Dim lLeft As Integer
			Dim iFlag1 As Short
			Dim iFlag2 As Short
			AppConfig.DecodeKey(sKey, StringTable.KeyContext(), iUsed, iFlag1, iFlag2, lDays, lLeft)
			If iUsed < iLicValid And iFlag1 < 2 And iFlag2 < 2 Then
				' And binds tighter than Or. A positive use count passes when flag2 is 0 and flag1
				' is 0, 1 or -1, or when flag1 is 1 and flag2 is 1 or -1. For example, iLicValid 3
				' with use count 1 and both flags 0 is usable.
				If (iUsed > 0 And iFlag1 = 0 And iFlag2 = 0 Or iUsed > 0 And Math.Abs(iFlag1) = 1 And iFlag2 = 0) Or (iUsed > 0) And Math.Abs(CInt(iFlag1 = 1)) And (Math.Abs(iFlag2) = 1) Then
					IsKeyUsable = True
				ElseIf iUsed = 0 And iFlag1 = 0 And iFlag2 = 0 AndAlso (lDays > 0 Or lDays = 0 And lLeft >= 0) Then
					IsKeyUsable = True
				End If
			End If
		End Function
		
		''' <summary>
		''' Returns the Windows system folder with a trailing separator. If the API call returns 0,
		''' the string is cut to empty and the result is only the separator.
		''' </summary>
		Private Overloads Function GetSystemDir() As String
			Dim s As String = New String(Chr(0), 145)
			Dim iLen As Integer
			
			iLen = GetSystemDirectory(s, 145)
			s = VB.Left(s, iLen)
			If Right(s, 1) <> StringTable.PathSeparator() Then
				GetSystemDir = s & StringTable.PathSeparator()
			Else
				GetSystemDir = s
			End If
			
		End Function
		
		Private Sub SetOption(ByVal bValue As Boolean)
			AppConfig.OptionFlag = bValue
		End Sub
		
		Private Sub SetCorrupted()
			bCorrupted = True
		End Sub
		
		''' <summary>
		''' Reads the whole file, joining lines without line breaks, decrypts it as one block and
		''' splits it on AppConfig.Separator. Each item is then classified by the first marker it
		''' contains. Returns the count item's value, or 0 when the file is missing or has no count.
		''' </summary>
		Private Function ReadLicenseFile() As Short
			On Error GoTo L0
			Dim i As Short
			Dim iFile As Integer
			Dim sData As String
			Dim sItem As String
			Dim sContent As String = ""
			Dim sLine As String
			Dim vItems As Object
			Dim iErr As Integer
			sItem = ""
			b_Win2KUsed = False
			' Cleared first so that a missing or unreadable file leaves the product unregistered;
			' it is set from b_Win2KUsed only after the loop completes.
			AppConfig.IsRegistered = False
			If Not File.Exists(sLicFPath) Then
				Exit Function
			End If
			sLine = ""
			sData = ""
			iFile = 0
			FileClose(iFile)
			FileOpen(1, sLicFPath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
			Do While Not EOF(1)
				sLine = LineInput(1)
				sContent = sContent & sLine
				sLine = ""
			Loop
			FileClose(1)
			sData = AppConfig.Decrypt(1, sContent)
			vItems = Split(sData, AppConfig.Separator)
			For i = LBound(vItems) To UBound(vItems)
				sItem = CStr(vItems(i))
				If InStr(sItem, StringTable.FlagMarker()) Then
					' Mid with length Len - 13 drops the first 12 characters and the last one. The
					' count, name and key branches trim the same way with prefixes of 20, 15 and
					' 8.
					sItem = Mid(sItem, 13, Len(sItem) - 13)
					SetCorrupted()
				ElseIf InStr(sItem, StringTable.CountMarker()) Then
					sItem = Mid(sItem, 21, Len(sItem) - 21)
					' The unlimited value is matched case-insensitively and marks the file
					' corrupted without setting a count.
					If LCase(sItem) = StringTable.UnlimitedValue() Then
						bCorrupted = True
					ElseIf sItem <> "" Then
						' A non-numeric count makes CShort raise, jumping to L0 with IsRegistered
						' still False.
						ReadLicenseFile = CShort(sItem)
					End If
					b_Win2KUsed = True
				ElseIf InStr(sItem, StringTable.UnregisteredMarker()) Then
					b_Win2KUsed = False
				ElseIf InStr(sItem, StringTable.NameMarker()) Then
					sItem = Mid(sItem, 16, Len(sItem) - 16)
					If Not (sItem = "") And sCompType = "" Then
						sCompType = Trim(sItem)
					End If
				ElseIf InStr(sItem, StringTable.KeyMarker()) And iLNum < 25000 Then
					iLNum = iLNum + 1
					ReDim Preserve sLStr(iLNum)
					sLStr(iLNum) = Mid(sItem, 9, Len(sItem) - 9)
				End If
				sItem = ""
			Next
			AppConfig.IsRegistered = b_Win2KUsed
			Exit Function
L0:
			iErr = Err.Number
		End Function
		
		Public Function GetLicenseStatus() As Short
			GetLicenseStatus = AppConfig.LicenseStatus
		End Function
		
		Public Function GetAttemptCount() As Short
			GetAttemptCount = AppConfig.AttemptCount
		End Function
		
		Public Function GetProductName() As String
			GetProductName = msProductName
		End Function
		
		''' <summary>
		''' Ignores an empty path. Otherwise it joins the current AppConfig.LicenseFileName to the
		''' path, so DataFolder must be set before this call for a new name to be used.
		''' </summary>
		Public Sub SetDataPath(ByVal sNewAppPath As String)
			If sNewAppPath <> "" Then
				If Right(sNewAppPath, 1) <> StringTable.PathSeparator() Then
					sLicFPath = sNewAppPath & StringTable.PathSeparator() & AppConfig.LicenseFileName
					AppConfig.KeyPath = sNewAppPath & StringTable.KeyFileWithSeparator()
				Else
					sLicFPath = sNewAppPath & AppConfig.LicenseFileName
					AppConfig.KeyPath = sNewAppPath & StringTable.KeyFileName()
				End If
				AppConfig.DataPath = sNewAppPath
			End If
		End Sub
		
		''' <summary>
		''' Restores the owner, company, product, file name and Normal mode that the setters below
		''' replace.
		''' </summary>
		Private Sub InitDefaults()
			AppConfig.IsLoaded = False
			AppConfig.Owner = StringTable.DefaultOwner()
			AppConfig.Company = StringTable.DefaultCompany()
			AppConfig.Product = StringTable.DefaultProduct()
			AppConfig.LicenseFileName = StringTable.DefaultLicenseFileName()
			AppConfig.Mode = RunMode.Normal
		End Sub
		
		''' <summary>
		''' The activation form is created before defaults are applied, so Token can be set right
		''' after construction.
		''' </summary>
		Public Sub New()
			mCustomPath = New ActivationForm
			InitDefaults()
		End Sub
		
		''' <summary>
		''' The getter always returns Nothing; only the setter has an effect.
		''' </summary>
		Public Property Token() As Object
			Get
				Token = Nothing
			End Get
			Set(ByVal Value As Object)
				mCustomPath.ActivationId = CStr(Value)
			End Set
		End Property
		
		Public Property Owner() As Object
			Get
				Owner = AppConfig.Owner
			End Get
			Set(ByVal Value As Object)
				AppConfig.Owner = CStr(Value)
			End Set
		End Property
		
		Public Property Company() As Object
			Get
				Company = AppConfig.Company
			End Get
			Set(ByVal Value As Object)
				' Empty values are ignored, keeping the default set by InitDefaults.
				If Value <> "" Then
					AppConfig.Company = CStr(Value)
				End If
			End Set
		End Property
		
		Public Property Product() As Object
			Get
				Product = AppConfig.Product
			End Get
			Set(ByVal Value As Object)
				If Value <> "" Then
					AppConfig.Product = CStr(Value)
				End If
			End Set
		End Property
		
		Public Property Mode() As RunMode
			Get
				Mode = AppConfig.Mode
			End Get
			Set(ByVal Value As RunMode)
				AppConfig.Mode = Value
			End Set
		End Property
		
		''' <summary>
		''' Reads and writes the license file name that SetDataPath joins to the data path.
		''' </summary>
		Public Property DataFolder() As Object
			Get
				DataFolder = AppConfig.LicenseFileName
			End Get
			Set(ByVal Value As Object)
				If Value <> "" Then
					AppConfig.LicenseFileName = CStr(Value)
				End If
			End Set
		End Property
		
		''' <summary>
		''' This title is also prefixed to the error message box titles in SaveActivationStamp and
		''' LoadKeyFile.
		''' </summary>
		Public WriteOnly Property Title() As Object
			Set(ByVal Value As Object)
				AppConfig.Title = CStr(Value)
			End Set
		End Property
		
		Public WriteOnly Property Subtitle() As Object
			Set(ByVal Value As Object)
				AppConfig.Subtitle = CStr(Value)
			End Set
		End Property
		
		Public WriteOnly Property Label() As Object
			Set(ByVal Value As Object)
				AppConfig.Label = CStr(Value)
			End Set
		End Property
		
		Public ReadOnly Property Licensee() As String
			Get
				Licensee = sCustUserName
			End Get
		End Property
		
		Public ReadOnly Property Kind() As String
			Get
				Kind = msKind
			End Get
		End Property
		
		Public ReadOnly Property Edition() As String
			Get
				Edition = msEdition
			End Get
		End Property
		
		Public ReadOnly Property Channel() As String
			Get
				Channel = msChannel
			End Get
		End Property
		
		''' <summary>
		''' Each read re-reads the license file, updates iLicValid and AppConfig.LicenseStatus, may
		''' append keys and may write a stamp. If AppConfig.IsLicensed is already set, the result is
		''' True. Otherwise the result follows IsLicensed after a successful key check, and is True
		''' when the check fails.
		''' </summary>
		Public ReadOnly Property IsValid() As Boolean
			Get
				iLicValid = ReadLicenseFile()
				AppConfig.LicenseStatus = iLicValid
				If Not AppConfig.IsLicensed Then
					If ValidateStoredKeys() Then
						If Not AppConfig.IsLicensed Then
							IsValid = False
						Else
							IsValid = True
						End If
					Else
						IsValid = True
					End If
				Else
					IsValid = True
				End If
				' Checked after the licensing result, so a revoked or blocked kind forces False.
				If msKind = StringTable.RevokedKind() Or msKind = StringTable.BlockedKind() Then
					IsValid = False
				End If
				' Runs last, so an expiry date accepted by CheckExpiry turns the result back to
				' True even for a revoked or blocked kind.
				If msExpiryDate <> "" AndAlso AppConfig.CheckExpiry(msExpiryDate) Then
					IsValid = True
				End If
			End Get
		End Property
		
		Public ReadOnly Property Timestamp() As String
			Get
				Timestamp = msTimestamp
			End Get
		End Property
		
		Public ReadOnly Property ServerId() As String
			Get
				ServerId = msServerId
			End Get
		End Property
		
		Public ReadOnly Property ServerKey() As String
			Get
				ServerKey = msServerKey
			End Get
		End Property
		
		''' <summary>
		''' The result starts at the default False and becomes True only when a non-empty code
		''' passes AppConfig.CheckCode, whatever the kind.
		''' </summary>
		Public ReadOnly Property IsActivated() As Boolean
			Get
				If msKind = StringTable.RevokedKind() Or msKind = StringTable.BlockedKind() Then
					IsActivated = False
				End If
				If msCode <> "" AndAlso AppConfig.CheckCode(msCode) Then
					IsActivated = True
				End If
			End Get
		End Property
		
		Public ReadOnly Property InstallKey() As String
			Get
				' Fills the field with the default on first read and keeps it until a load with a
				' mode other than 1 or 2 replaces it.
				If msInstallKey = "" Then
					msInstallKey = StringTable.DefaultInstallKey()
				End If
				InstallKey = msInstallKey
			End Get
		End Property
		
		Public ReadOnly Property ExpiryDate() As String
			Get
				ExpiryDate = msExpiryDate
			End Get
		End Property
		
		Public ReadOnly Property RegisterKey() As String
			Get
				If msRegisterKey = "" Then
					msRegisterKey = StringTable.DefaultRegisterKey()
				End If
				RegisterKey = msRegisterKey
			End Get
		End Property
		
		Public ReadOnly Property Code() As String
			Get
				Code = msCode
			End Get
		End Property
		
		''' <summary>
		''' CDate raises when the expiry string is empty or not a date. Before expiry, it returns
		''' the day count decoded from that string with ExpiryContext plus one, so a decoded 4 gives
		''' 5; at or after expiry it returns 0.
		''' </summary>
		Public Function GetDaysLeft() As Short
			Dim iCompare As Integer = 0
			Dim iDays As Short
			iCompare = DateTime.Compare(Now, CDate(msExpiryDate))
			If iCompare < 0 Then
				AppConfig.DecodeKey(msExpiryDate, StringTable.ExpiryContext(), iDays, 0, 0, 0, 0)
				iDays = iDays + 1
			Else
				iDays = 0
			End If
			GetDaysLeft = iDays
		End Function
		
		Public ReadOnly Property ContactInfo() As String
			Get
				ContactInfo = msContactInfo
			End Get
		End Property
		
		Public ReadOnly Property Notice() As String
			Get
				Notice = msNotice
			End Get
		End Property
		
		Public WriteOnly Property Comment() As Object
			Set(ByVal Value As Object)
				AppConfig.Comment = CStr(Value)
			End Set
		End Property
		
		Public ReadOnly Property SupportUrl() As String
			Get
				SupportUrl = msSupportUrl
			End Get
		End Property
		
		''' <summary>
		''' Shows RegisterForm modally and takes the activated level before reloading. It then
		''' stores new data in the fields through LoadLicenseData with mode 3, so that reload does
		''' not change the returned level.
		''' </summary>
		Public Function ShowActivationDialog() As LicenseLevel
			moRegisterForm = New RegisterForm
			moRegisterForm.ShowDialog()
			moRegisterForm.Close()
			ShowActivationDialog = AppConfig.ActivatedLevel
			Me.LoadLicenseData(3, StringTable.ActivationCommand(), AppConfig.UserKey, AppConfig.Subtitle, AppConfig.Label)
		End Function
		
		''' <summary>
		''' Reads license data from AppConfig.ProcessLicense with the read command into 22 locals.
		''' Modes 1 and 2 return six values through the ByRef outputs and leave the fields
		''' unchanged; any other mode copies everything into the fields and AppConfig.LicenseStatus.
		''' The function's return value is never assigned, so it is always 0.
		''' </summary>
		Private Function LoadLicenseData(ByVal iMode As Short, ByVal sSource As String, ByVal sArg1 As String, ByVal sArg2 As String, ByVal sArg3 As String, Optional ByRef sInfo1 As String = "", Optional ByRef sInfo2 As String = "", Optional ByRef sInfo3 As String = "", Optional ByRef sKindOut As String = "", Optional ByRef iStatusOut As Short = 0, Optional ByRef sExtra As String = "") As Short
			Dim iStatus As Short
			On Error GoTo L0
			Dim sProductKey As String = ""
			Dim sProductCode As String = ""
			Dim sInfoValue1 As String = ""
			Dim sUserCode As String = ""
			Dim sInfoValue2 As String = ""
			Dim sInfoValue3 As String = ""
			Dim sKind As String = ""
			Dim sEdition As String = ""
			Dim sChannel As String = ""
			Dim sTimestamp As String = ""
			Dim sLicensee As String = ""
			Dim sServerId As String = ""
			Dim sProductName As String = ""
			Dim sServerKey As String = ""
			Dim sExpiry As String = ""
			Dim sExtraValue As String = ""
			Dim sCode As String = ""
			Dim sInstallKey As String = ""
			Dim sRegisterKey As String = ""
			Dim sContact As String = ""
			Dim sNotice As String = ""
			Dim sSupportUrl As String = ""
			AppConfig.ProcessLicense(sSource, StringTable.ReadCommand(), sArg1, sArg2, sArg3, sProductKey, sProductCode, sInfoValue1, sUserCode, sInfoValue2, sInfoValue3, sKind, sEdition, sChannel, iStatus, sTimestamp, sLicensee, sServerId, sProductName, sServerKey, sExpiry, sExtraValue, sCode, sInstallKey, sRegisterKey, sContact, sNotice, sSupportUrl)
			If iMode = 1 Or iMode = 2 Then
				sInfo1 = sInfoValue1
				sInfo2 = sInfoValue2
				sInfo3 = sInfoValue3
				sKindOut = sKind
				sExtra = sExtraValue
				iStatusOut = iStatus
			Else
				msProductKey = sProductKey
				msProductCode = sProductCode
				msUserCode = sUserCode
				msKind = sKind
				msEdition = sEdition
				msChannel = sChannel
				AppConfig.LicenseStatus = iStatus
				msTimestamp = sTimestamp
				sCustUserName = sLicensee
				msServerId = sServerId
				msProductName = sProductName
				msServerKey = sServerKey
				msExpiryDate = sExpiry
				sExtra = sExtraValue
				msCode = sCode
				msInstallKey = sInstallKey
				msRegisterKey = sRegisterKey
				msContactInfo = sContact
				msNotice = sNotice
				msSupportUrl = sSupportUrl
			End If
' If ProcessLicense raises, execution arrives here before any field or output has been written.
L0:
			If Err.Number > 0 Then
				Exit Function
			End If
		End Function
		
		''' <summary>
		''' The owner must be an IWin32Window, otherwise the cast raises. The extra form arguments
		''' are passed as empty strings, False and Nothing.
		''' </summary>
		Public Sub ShowRegistrationForm(ByVal oOwner As Object, ByVal bFlag As Boolean, ByVal oData As Object, ByVal sText1 As String, ByVal sText2 As String)
			Dim frm As Licensing.LicenseForm = New Licensing.LicenseForm(Me, bFlag, oData, sText1, sText2, "", "", False, Nothing, Nothing)
			frm.ShowDialog(CType(oOwner, IWin32Window))
			frm = Nothing
		End Sub
		
		Public Sub ShowConfiguredRegistrationForm(ByVal oOwner As Object, ByVal bFlag As Boolean, ByVal oData As Object, ByVal sText1 As String, ByVal sText2 As String, ByVal sText3 As String, ByVal sText4 As String, ByVal bOption As Boolean, ByVal oMigrateHandler As AppDataMigrateHandler, ByVal oActivatedHandler As LicenseActivatedHandler)
			Dim frm As Licensing.LicenseForm = New Licensing.LicenseForm(Me, bFlag, oData, sText1, sText2, sText3, sText4, bOption, oMigrateHandler, oActivatedHandler)
			frm.ShowDialog(CType(oOwner, IWin32Window))
			frm = Nothing
		End Sub
		
		''' <summary>
		''' Does the same work as LoadLicenseData. In the storing path it also clears
		''' AppConfig.IsLicensed, the key count and the first-key use count, so the next IsValid
		''' read rebuilds the key list from the file.
		''' </summary>
		Public Sub RefreshLicenseData(ByVal iMode As Short, ByVal sSource As String, ByVal sArg1 As String, ByVal sArg2 As String, ByVal sArg3 As String, Optional ByRef sInfo1 As String = "", Optional ByRef sInfo2 As String = "", Optional ByRef sInfo3 As String = "", Optional ByRef sKindOut As String = "", Optional ByRef iStatusOut As Short = 0, Optional ByRef sExtra As String = "")
			Dim iStatus As Short
			On Error GoTo L0
			Dim sProductKey As String = ""
			Dim sProductCode As String = ""
			Dim sInfoValue1 As String = ""
			Dim sUserCode As String = ""
			Dim sInfoValue2 As String = ""
			Dim sInfoValue3 As String = ""
			Dim sKind As String = ""
			Dim sEdition As String = ""
			Dim sChannel As String = ""
			Dim sTimestamp As String = ""
			Dim sLicensee As String = ""
			Dim sServerId As String = ""
			Dim sProductName As String = ""
			Dim sServerKey As String = ""
			Dim sExpiry As String = ""
			Dim sExtraValue As String = ""
			Dim sCode As String = ""
			Dim sInstallKey As String = ""
			Dim sRegisterKey As String = ""
			Dim sContact As String = ""
			Dim sNotice As String = ""
			Dim sSupportUrl As String = ""
			AppConfig.ProcessLicense(sSource, StringTable.ReadCommand(), sArg1, sArg2, sArg3, sProductKey, sProductCode, sInfoValue1, sUserCode, sInfoValue2, sInfoValue3, sKind, sEdition, sChannel, iStatus, sTimestamp, sLicensee, sServerId, sProductName, sServerKey, sExpiry, sExtraValue, sCode, sInstallKey, sRegisterKey, sContact, sNotice, sSupportUrl)
			If iMode = 1 Or iMode = 2 Then
				sInfo1 = sInfoValue1
				sInfo2 = sInfoValue2
				sInfo3 = sInfoValue3
				sKindOut = sKind
				sExtra = sExtraValue
				iStatusOut = iStatus
			Else
				msProductKey = sProductKey
				msProductCode = sProductCode
				msUserCode = sUserCode
				msKind = sKind
				msEdition = sEdition
				msChannel = sChannel
				AppConfig.LicenseStatus = iStatus
				msTimestamp = sTimestamp
				sCustUserName = sLicensee
				msServerId = sServerId
				msProductName = sProductName
				msServerKey = sServerKey
				msExpiryDate = sExpiry
				sExtra = sExtraValue
				msCode = sCode
				msInstallKey = sInstallKey
				msRegisterKey = sRegisterKey
				msContactInfo = sContact
				msNotice = sNotice
				msSupportUrl = sSupportUrl
				AppConfig.IsLicensed = False
				iLNum = 0
				iWin2KValid = 0
			End If
L0:
			If Err.Number > 0 Then
				Exit Sub
			End If
		End Sub
		
		''' <summary>
		''' Lets code outside the class raise StateChanged, which carries no arguments.
		''' </summary>
		Public Sub RaiseStateChanged()
			RaiseEvent StateChanged()
		End Sub
		
		Public Delegate Sub StateChangedHandler()
		
		Public Delegate Sub AppDataMigrateHandler(ByVal oldAppDataPath As String, ByVal newAppDataPath As String)
		
		Public Delegate Sub LicenseActivatedHandler(ByVal activatedLicenseType As LicenseLevel)
		
		''' <summary>
		''' Integer levels 0 to 5 returned by ShowActivationDialog and passed to
		''' LicenseActivatedHandler.
		''' </summary>
		Public Enum LicenseLevel As Integer
			Unknown = 0
			Trial = 1
			Standard = 2
			Professional = 3
			Enterprise = 4
			Lifetime = 5
		End Enum
		
		Public Enum RunMode As Integer
			Normal = 0
			Demo = 1
		End Enum
	End Class
	
End Namespace
