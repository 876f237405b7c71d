' Looks up mail-enabled Active Directory users and groups and ties the results to WinForms address
' boxes and name-picking dialogs. GetDisplayNames walks a semicolon-separated RichTextBox, marks
' entries that are not valid addresses, and resolves each one through ShowCheckNameDialog.
' ShowCheckNameDialog uses CheckNamesInAD for a prefix search and opens CheckNamesDialog when the
' match is not unique. The GetEMailAddressForADObjects overloads and GetDisplayNameofEmailAddress
' translate between cn and mail with exact-match searches under the default naming context. The
' Show...Dialog methods hand boxes or recipient lists to picker forms and copy results back only
' when the user accepts.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.DirectoryServices
Imports Pelvera.DirectoryServices
Imports Contacts

Namespace Pelvera.DirectoryServices

Public Class ActiveDirectory
    ''' <summary>
    ''' Passed as the source name on every WriteToLogFile call in this class.
    ''' </summary>
    Const ClassName As String = " Pelvera.DirectoryServices.ActiveDirectory"

#Region "Constructors"

    ''' <summary>
    ''' Copies the product names and log file name into the g-prefixed values, which every method
    ''' here reads when it logs an error or builds another instance.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ErrorLogFileName As String)
        gProductLongName = ProductLongName
        gProductShortName = ProductShortName
        gErrorLogFileName = ErrorLogFileName
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Works in two passes over the same split entries. The first pass only recolours entries that
    ''' are not valid addresses. The second pass replaces each entry in place with its resolved
    ''' display name, or deletes it. The text box is edited directly, so callers see the rewritten
    ''' recipient line afterwards.
    ''' </summary>
    Public Function GetDisplayNames(ByRef AddressTextBox As System.Windows.Forms.RichTextBox) As String

        Dim EmailAddresses() As String
        Dim bResolved As Boolean
        Dim bUnresolved As Boolean
        Dim ActiveDirectory As ActiveDirectory
        Dim strDisplayName As String = String.Empty
        Dim iStartIndex As Integer

        Dim strDisplayNames As String = String.Empty

        iStartIndex = 0

        Try
            If Not (String.IsNullOrEmpty(AddressTextBox.Text)) Then
                EmailAddresses = AddressTextBox.Text.Split(";")

                ' A fresh instance is built from the same g-prefixed values, so the constructor
                ' writes back the values already stored.
                ActiveDirectory = New ActiveDirectory(gProductLongName, gProductShortName, gErrorLogFileName)

                iStartIndex = 0

                Dim i As Integer

                For i = 0 To EmailAddresses.Length - 1

                    If Not String.IsNullOrEmpty(EmailAddresses(i)) Then

                        If Not IsValidMailAddress(EmailAddresses(i)) Then
                            Dim objFont As New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Underline)

                            ' The search starts at iStartIndex so repeated text finds its next
                            ' occurrence. For "bob;bob", the first "bob" is at 0 with length 3,
                            ' iStartIndex becomes 3, and IndexOf("bob", 3) then finds the second
                            ' one at 4.
                            AddressTextBox.Select(AddressTextBox.Text.IndexOf(EmailAddresses(i), iStartIndex), EmailAddresses(i).Length)

                            iStartIndex = AddressTextBox.SelectionStart + AddressTextBox.SelectionLength

                            AddressTextBox.SelectionColor = System.Drawing.Color.Red
                            AddressTextBox.SelectionFont = objFont
                        End If
                    End If
                Next

                ' Reset so the second pass searches from the start again, because the first pass
                ' left iStartIndex at the end of the last marked entry.
                iStartIndex = 0

                For i = 0 To EmailAddresses.Length - 1

                    strDisplayName = String.Empty
                    bUnresolved = False

                    ' Only text that IsValidMailAddress rejects goes to the directory; a valid
                    ' address is kept as its own display name and is later re-inserted with the
                    ' resolved formatting.
                    If Not (IsValidMailAddress(EmailAddresses(i))) Then
                        ActiveDirectory.ShowCheckNameDialog(EmailAddresses(i).Trim, strDisplayName, bUnresolved)
                    Else
                        strDisplayName = EmailAddresses(i)
                        bResolved = True
                    End If

                    ' ShowCheckNameDialog sets bUnresolved when the user chose to drop the entry
                    ' in CheckNamesDialog, so the entry's text is removed from the box. This
                    ' search begins at the start of the text rather than at iStartIndex.
                    If (bUnresolved = True) Then
                        AddressTextBox.Select(AddressTextBox.Text.IndexOf(EmailAddresses(i)), EmailAddresses(i).Length)
                        iStartIndex = AddressTextBox.SelectionStart
                        AddressTextBox.SelectedText = String.Empty
                    Else
                        If Not (String.IsNullOrEmpty(strDisplayName)) Then
                            Dim objFont As New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Underline)

                            AddressTextBox.Select(AddressTextBox.Text.IndexOf(EmailAddresses(i), iStartIndex), EmailAddresses(i).Length)

                            iStartIndex = AddressTextBox.SelectionStart + strDisplayName.Length
                            AddressTextBox.SelectedText = strDisplayName
                            ' SelectedText assignment moves the selection, so the inserted name is
                            ' reselected before its colour and underline are applied.
                            AddressTextBox.SelectionStart = iStartIndex - strDisplayName.Length
                            AddressTextBox.SelectionLength = strDisplayName.Length
                            AddressTextBox.SelectionColor = System.Drawing.SystemColors.WindowText
                            AddressTextBox.SelectionFont = objFont
                            ' The caret is moved to the end with a regular font so text the user
                            ' types next is not underlined.
                            AddressTextBox.SelectionStart = AddressTextBox.Text.Length
                            objFont = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Regular)
                            AddressTextBox.SelectionFont = objFont

                            bResolved = True
                        Else
                            bResolved = False
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLogFile(ClassName, "ZipFilesAndFolders", ex.Message, gErrorLogFileName, 0L)
        Finally
            ' Set in Finally so a value is returned even after a logged exception. It holds the
            ' outcome of the last entry that set it, since an unresolved entry leaves it
            ' unchanged, and the Boolean is converted to the String return type.
            GetDisplayNames = bResolved
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when CheckNamesDialog was shown (zero or several matches). With exactly
    ''' one match, DisplayName becomes that entry's cn and the result is False. DisplayName and
    ''' ISDeleteThisList are both read as the dialog's starting values and written back.
    ''' </summary>
    Public Function ShowCheckNameDialog(ByVal ToAddressName As String,
                                        ByRef DisplayName As String,
                                        ByRef ISDeleteThisList As Boolean) As Boolean

        Dim objFormCheckName As CheckNamesDialog = Nothing
        Dim SearchResults As SearchResult
        Dim SearchResultCollection As System.DirectoryServices.SearchResultCollection = Nothing
        Dim IsMultipleValuesAvailable As Boolean = False

        Try
            ' An empty or null name returns False without searching, leaving DisplayName
            ' untouched.
            If String.IsNullOrEmpty(ToAddressName) Then Exit Try

            ' A True result means the search ran, even with no matches, so the match count is
            ' tested separately. A failed search clears DisplayName instead.
            If (CheckNamesInAD(SearchResultCollection, ToAddressName, gErrorLogFileName) = True) Then

                ' Both no match and an ambiguous match go to the dialog, which receives the raw
                ' results and the typed text so the user can pick or discard.
                If (SearchResultCollection.Count = 0 Or SearchResultCollection.Count > 1) Then
                    objFormCheckName = New CheckNamesDialog

                    objFormCheckName.UserDisplayName = DisplayName
                    objFormCheckName.ISDeleteThisList = ISDeleteThisList

                    objFormCheckName.SearchResultCollection = SearchResultCollection
                    objFormCheckName.ToAddressName = ToAddressName

                    objFormCheckName.ShowDialog()

                    ' Any result other than Cancel, including closing by other means, copies the
                    ' user's choice back; Cancel keeps the caller's original values.
                    If ((objFormCheckName.DialogResult <> DialogResult.Cancel)) Then
                        DisplayName = objFormCheckName.UserDisplayName
                        ISDeleteThisList = objFormCheckName.ISDeleteThisList
                    End If
                    IsMultipleValuesAvailable = True
                    Exit Try
                ElseIf (SearchResultCollection.Count = 1) Then
                    ' The loop exits after the first item and is used only to read the single
                    ' result's cn.
                    For Each SearchResults In SearchResultCollection
                        DisplayName = SearchResults.Properties("cn")(0)
                        Exit For
                    Next
                    Exit Try
                End If
            Else
                DisplayName = String.Empty
            End If

        Catch ex As Exception
            WriteToLogFile(ClassName, "ShowCheckNameDialog", ex.Message, gErrorLogFileName, 0L)
        Finally
            ' This method disposes both the dialog and the search collection that CheckNamesInAD
            ' handed over, so neither may be used by the caller afterwards.
            ShowCheckNameDialog = IsMultipleValuesAvailable
            If objFormCheckName IsNot Nothing Then objFormCheckName.Dispose()
            If SearchResultCollection IsNot Nothing Then SearchResultCollection.Dispose()
            objFormCheckName = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The connection values go straight to RecipientPickerDialog, which is seeded with the
    ''' caller's current selection. The ByRef list is replaced only when the user presses OK. Any
    ''' other close, or an exception, returns False and leaves it as passed.
    ''' </summary>
    Public Function ShowBrowseForReceipientsDialog(ByVal strServerNameWithPortNo As String,
                                                 ByVal strOrganizationName As String,
                                                 ByVal strRecipientObjectClassName As String,
                                                 ByVal strUserName As String,
                                                 ByVal strPassword As String,
                                                 ByVal lngHandle As Long,
                                                 ByRef objRecipientSelectionInfo As Collection(Of RecipientSelectionInfo)) As Boolean

        Dim objForm As RecipientPickerDialog = Nothing

        Try
            objForm = New RecipientPickerDialog(strServerNameWithPortNo, strOrganizationName, strRecipientObjectClassName, strUserName, strPassword, lngHandle)

            objForm.RecipientObjectsInfo = objRecipientSelectionInfo

            objForm.ShowDialog()

            If (objForm.DialogResult = DialogResult.OK) Then
                objRecipientSelectionInfo = objForm.RecipientObjectsInfo
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            WriteToLogFile(ClassName, "ShowBrowseForReceipientsDialog", ex.Message, gErrorLogFileName, 0L)
            Return False
        Finally
            If objForm IsNot Nothing Then objForm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Wraps one name in a one-element array for the list overload and returns the first address
    ''' found. If the search fails or finds nothing, ADObjectEmailAddress is left as passed and the
    ''' result is False.
    ''' </summary>
    Public Function GetEMailAddressForADObjects(ByVal ADObjectDisplayName As String, ByRef ADObjectEmailAddress As String) As Boolean
        Dim bRetVal As Boolean = False
        Dim strADObjectDisplayName(0) As String
        Dim strADObjectEMailAddress() As String = {}
        Try
            strADObjectDisplayName(0) = ADObjectDisplayName
            If (GetEMailAddressForADObjects(strADObjectDisplayName, strADObjectEMailAddress)) Then
                ADObjectDisplayName = strADObjectDisplayName(0)
                ADObjectEmailAddress = strADObjectEMailAddress(0)
                bRetVal = True
            End If
        Catch ex As Exception
            WriteToLogFile(ClassName, "SearchNames", ex.Message, gErrorLogFileName, 0L)
            bRetVal = False
        End Try
        Return bRetVal
    End Function


    ''' <summary>
    ''' Builds an OR of exact cn matches and collects the mail value of every directory hit.
    ''' Addresses come back in the order FindAll returns them, one per matching entry, so they need
    ''' not line up with the input names or match their count.
    ''' </summary>
    Public Function GetEMailAddressForADObjects(ByVal ListofADObjectDisplayName() As String, ByRef ListofADObjectEmailAddress() As String) As Boolean
        Dim bEmailsResolved As Boolean = False
        Dim strDomainName As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strListofObjects As String = String.Empty
        Dim iCount As Integer = 0

        'Local Declarations
        Dim objLocalDirectoryEntry As DirectoryEntry = Nothing
        Dim objLocalDirectorySearcher As DirectorySearcher = Nothing
        Dim Results As SearchResult = Nothing
        Dim SearchResultsCollection As SearchResultCollection = Nothing
        Try
            ' For {"a", "b"} this produces "(|(cn=a)(cn=b))". A null array throws here; the
            ' exception is logged and the result is False.
            If (ListofADObjectDisplayName.Length > 0) Then
                For iCount = 0 To ListofADObjectDisplayName.GetUpperBound(0)
                    strListofObjects = strListofObjects & "(cn=" & EscapeLdapFilterValue(ListofADObjectDisplayName(iCount)) & ")"
                Next
                strListofObjects = "(|" & strListofObjects & ")"
            End If

            If (String.IsNullOrEmpty(strListofObjects) = False) Then
                ' The fixed part matches users that have homeMDB or msExchHomeServerName, users
                ' with mailnickname but neither of those, and groups with mailnickname but
                ' neither. The cn list is ANDed onto it.
                strFilter = "(&(|(&(objectCategory=person)" & _
                    "(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" & _
                    "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)" & _
                    "(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)" & _
                    "(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" & _
                    strListofObjects & ")"
            Else
                ' With an empty input array there is no cn restriction, so every object matching
                ' the mail-enabled filter is returned.
                strFilter = "(|(&(objectCategory=person)" & _
                    "(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" & _
                    "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)" & _
                    "(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)" & _
                    "(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))"
            End If

            ' An empty argument is passed, and the result is used as the search root for a Secure
            ' bind with no explicit credentials.
            strDomainName = GetDefalutNamingContext(String.Empty)

            If (OpenDirectoryEntryObject(strDomainName, String.Empty, String.Empty, AuthenticationTypes.Secure, objLocalDirectoryEntry) = True) Then
                If (OpenDirectorySearcher(objLocalDirectoryEntry, SearchScope.Subtree, New String() {"cn", "mail"}, strFilter, objLocalDirectorySearcher) = True) Then
                    SearchResultsCollection = objLocalDirectorySearcher.FindAll()

                    ' No hits sets the output array to Nothing and returns False, so callers must
                    ' check the result before reading the array.
                    If (SearchResultsCollection.Count > 0) Then
                        ReDim ListofADObjectEmailAddress(SearchResultsCollection.Count - 1)
                        iCount = 0
                        For Each Results In SearchResultsCollection
                            Dim EmailAddress As String
                            ' Reads the first mail value; an entry with no mail value throws, and
                            ' the whole call then returns False through the Catch.
                            EmailAddress = Results.Properties("mail")(0).ToString
                            ListofADObjectEmailAddress(iCount) = EmailAddress
                            EmailAddress = String.Empty
                            iCount = iCount + 1
                        Next
                        bEmailsResolved = True
                    Else
                        ListofADObjectEmailAddress = Nothing
                    End If
                End If
                objLocalDirectorySearcher.Dispose()
            End If
            objLocalDirectoryEntry.Close()
        Catch ex As Exception
            WriteToLogFile(ClassName, "SearchNames", ex.Message, gErrorLogFileName, 0L)
            bEmailsResolved = False
        Finally
            If SearchResultsCollection IsNot Nothing Then SearchResultsCollection.Dispose()
            If objLocalDirectorySearcher IsNot Nothing Then objLocalDirectorySearcher.Dispose()
            If objLocalDirectoryEntry IsNot Nothing Then objLocalDirectoryEntry.Close()
            objLocalDirectorySearcher = Nothing
            objLocalDirectoryEntry = Nothing
            SearchResultsCollection = Nothing
            GetEMailAddressForADObjects = bEmailsResolved
        End Try
    End Function

    ''' <summary>
    ''' Returns the cn of the first entry whose mail equals the given address exactly. It returns ""
    ''' for empty input, no match or any logged error.
    ''' </summary>
    Public Function GetDisplayNameofEmailAddress(ByVal EmailAddress As String) As String
        Dim strDomainName As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strListofObjects As String = String.Empty
        Dim bIsSearchResultExists As Boolean = False

        'Local Declarations
        Dim objLocalDirectoryEntry As DirectoryEntry = Nothing
        Dim objLocalDirectorySearcher As DirectorySearcher = Nothing
        Dim Results As SearchResult = Nothing
        Dim SearchResultsCollection As SearchResultCollection = Nothing

        GetDisplayNameofEmailAddress = ""

        Try
            If (String.IsNullOrEmpty(EmailAddress)) Then Return ""

            ' The OR holds a single term; the value is escaped so characters such as * or ( in the
            ' address are matched literally.
            strListofObjects = "(|(mail=" & EscapeLdapFilterValue(EmailAddress) & "))"

            strFilter = "(&(|(&(objectCategory=person)" &
             "(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" &
             "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)" &
             "(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)" &
             "(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" &
             strListofObjects & ")"

            strDomainName = GetDefalutNamingContext(String.Empty)

            If (OpenDirectoryEntryObject(strDomainName, String.Empty, String.Empty, AuthenticationTypes.Secure, objLocalDirectoryEntry) = True) Then
                If (OpenDirectorySearcher(objLocalDirectoryEntry, SearchScope.Subtree, New String() {"cn", "mail"}, strFilter, objLocalDirectorySearcher) = True) Then
                    SearchResultsCollection = objLocalDirectorySearcher.FindAll()

                    If (SearchResultsCollection.Count > 0) Then
                        ' Only the first hit is used when several entries share the same mail
                        ' value.
                        Results = SearchResultsCollection.Item(0)
                        GetDisplayNameofEmailAddress = Results.Properties("cn")(0).ToString
                        bIsSearchResultExists = True
                    End If
                End If
                objLocalDirectorySearcher.Dispose()
            End If
            objLocalDirectoryEntry.Close()
        Catch ex As Exception
            WriteToLogFile(ClassName, "SearchNames", ex.Message, gErrorLogFileName, 0L)
            bIsSearchResultExists = False
        Finally
            If SearchResultsCollection IsNot Nothing Then SearchResultsCollection.Dispose()
            If objLocalDirectorySearcher IsNot Nothing Then objLocalDirectorySearcher.Dispose()
            If objLocalDirectoryEntry IsNot Nothing Then objLocalDirectoryEntry.Close()
            objLocalDirectorySearcher = Nothing
            objLocalDirectoryEntry = Nothing
            SearchResultsCollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This overload and the next pass Nothing for the CC and BCC boxes they lack, so
    ''' FindNamesDialog gets only the boxes supplied.
    ''' </summary>
    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As System.Windows.Forms.RichTextBox,
                                     ByRef Parent As Object)
        ShowAddressBookDialog(ToAddressBox, Nothing, Nothing, Parent)
    End Sub

    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As System.Windows.Forms.RichTextBox,
                                      ByRef CCAddressBox As System.Windows.Forms.RichTextBox,
                                      ByRef Parent As Object)
        ShowAddressBookDialog(ToAddressBox, CCAddressBox, Nothing, Parent)
    End Sub

    ''' <summary>
    ''' FindNamesDialog receives the caller's boxes directly and fills them itself; nothing is
    ''' copied back here.
    ''' </summary>
    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As System.Windows.Forms.RichTextBox,
                                     ByRef CCAddressBox As System.Windows.Forms.RichTextBox,
                                     ByRef BCCAddressBox As System.Windows.Forms.RichTextBox,
                                     ByRef Parent As Object)
        Dim objfindGrid As FindNamesDialog
        Try

            objfindGrid = New FindNamesDialog

            objfindGrid.ToRecipientsBox = ToAddressBox
            objfindGrid.CcRecipientsBox = CCAddressBox
            objfindGrid.BccRecipientsBox = BCCAddressBox

            If (Not Parent Is Nothing) Then
                ' Parent must be castable to IWin32Window to be used as the owner window.
                ' Otherwise the cast throws and the error is logged without the dialog being
                ' shown.
                objfindGrid.ShowDialog(CType(Parent, System.Windows.Forms.IWin32Window))
            Else
                objfindGrid.ShowDialog()
            End If

            objfindGrid.Dispose()
            objfindGrid = Nothing
        Catch ex As Exception
            WriteToLogFile(ClassName, "ShowAddressBookDialog", ex.Message, gErrorLogFileName, 0L)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a prefix search on cn or mail and hands the open SearchResultCollection to the caller
    ''' through the ByRef argument; the caller becomes responsible for disposing it. The result is
    ''' True whenever FindAll ran, even with zero matches.
    ''' </summary>
    Private Function CheckNamesInAD(ByRef ObjADSearchresultCollection As SearchResultCollection,
                                    ByVal ADObjectNames As String,
                                    ByVal LogFileName As String) As Boolean
        Dim strDomainName As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strListofObjects As String = String.Empty
        Dim bIsSearchResultExists As Boolean = False

        'Local Declarations
        Dim objLocalDirectoryEntry As DirectoryEntry = Nothing
        Dim objLocalDirectorySearcher As DirectorySearcher = Nothing
        Try
            ' The trailing * makes this a prefix match on either attribute. For "smi" the tail is
            ' "(|(cn=smi*)(mail=smi*))"; a * typed by the user is escaped and so never acts as a
            ' wildcard.
            strFilter = "(&(|(&(objectCategory=person)" & _
                "(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" & _
                "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)" & _
                "(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)" & _
                "(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" & _
                "(|(cn=" & EscapeLdapFilterValue(ADObjectNames) & "*)" & _
                "(mail=" & EscapeLdapFilterValue(ADObjectNames) & "*)" & _
                "))"

            strDomainName = GetDefalutNamingContext(String.Empty)

            If (OpenDirectoryEntryObject(strDomainName, String.Empty, String.Empty, AuthenticationTypes.Secure, objLocalDirectoryEntry) = True) Then
                If (OpenDirectorySearcher(objLocalDirectoryEntry, SearchScope.Subtree, New String() {"cn", "mail"}, strFilter, objLocalDirectorySearcher) = True) Then
                    ObjADSearchresultCollection = objLocalDirectorySearcher.FindAll()

                    bIsSearchResultExists = True
                End If
                objLocalDirectorySearcher.Dispose()
            End If
            objLocalDirectoryEntry.Close()
        Catch ex As Exception
            WriteToLogFile(ClassName, "SearchNames", ex.Message, LogFileName, 0L)
            bIsSearchResultExists = False
        Finally
            If objLocalDirectorySearcher IsNot Nothing Then objLocalDirectorySearcher.Dispose()
            If objLocalDirectoryEntry IsNot Nothing Then objLocalDirectoryEntry.Close()
            objLocalDirectorySearcher = Nothing
            objLocalDirectoryEntry = Nothing
            CheckNamesInAD = bIsSearchResultExists
        End Try
    End Function

    ''' <summary>
    ''' Returns null or empty input unchanged, so callers concatenating it get an empty value in the
    ''' filter.
    ''' </summary>
    Private Function EscapeLdapFilterValue(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return Value
        ' The backslash is replaced first so the backslashes added by the later replacements are
        ' not escaped again. For example, "a*(b)" becomes "a\2a\28b\29".
        Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ControlChars.NullChar, "\00")
    End Function

#End Region

End Class

End Namespace
