' Searches the directory through System.DirectoryServices for mail recipients, lists them in a
' details list view, and appends chosen names to To, Cc or Bcc rich text boxes that the caller
' supplies. The caller sets the recipient box properties before the dialog loads, because
' InitialiseFormToDefault enables Cc and Bcc only for boxes that are already set. On Find, the
' selected scope filter is combined with prefix filters from the text boxes. FindRecipients runs a
' subtree search with that filter and adds one row per result, keyed by mail address. The To, Cc,
' Bcc and Properties buttons then act on the first selected row.
Imports System.DirectoryServices
Imports Contacts

Namespace Pelvera.DirectoryServices
Public Class FindNamesDialog

    ''' <summary>
    ''' Source tag passed to every WriteToLogFile call in this form, so log lines can be traced back
    ''' to this dialog.
    ''' </summary>
    Const errsource As String = " Pelvera.DirectoryServices.FindNamesDialog"

#Region "Private Variables"
    ''' <summary>
    ''' These three boxes belong to the calling form and are only filled through the write-only
    ''' properties; this dialog writes names into them but never creates them.
    ''' </summary>
    Private rchToRichText As RichTextBox
    Private rchCCRichText As RichTextBox
    Private rchBCCRichText As RichTextBox
    'Array to store the combo values
    Private searchScopeNames() As String = {"All Global Address List", "All Users", "All Groups", "All Contacts"}
#End Region


#Region "Form Events and Methods"
    ''' <summary>
    ''' Resets the list and buttons first, then fills the scope combo and selects an entry, so
    ''' FindButton_Click always has a valid SelectedIndex to read.
    ''' </summary>
    Private Sub FindNamesDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitialiseFormToDefault()
        SearchScopeComboBox.Items.AddRange(searchScopeNames)
        ' With the four fixed scope names this always selects index 0, the global address list
        ' scope.
        If SearchScopeComboBox.Items.Count > 0 Then
            SearchScopeComboBox.SelectedIndex = 0
        End If
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Set this before showing the dialog; ToButton is not enabled or disabled by
    ''' InitialiseFormToDefault, so its handler always writes to this box.
    ''' </summary>
    Friend WriteOnly Property ToRecipientsBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            rchToRichText = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads or before a Find; if it is still unset then,
    ''' InitialiseFormToDefault disables CcButton.
    ''' </summary>
    Friend WriteOnly Property CcRecipientsBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            rchCCRichText = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as CcRecipientsBox: BccButton is enabled only when this box was supplied before
    ''' the last reset.
    ''' </summary>
    Friend WriteOnly Property BccRecipientsBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            rchBCCRichText = value
        End Set
    End Property
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Method to initialise the form to its default values..
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitialiseFormToDefault()

        ' Hidden on every reset; FindRecipients shows it again only when a search returns zero
        ' results.
        NoEntriesLabel.Visible = False

        ''Reset the list view...
        RecipientsListView.Items.Clear()
        ' Columns are cleared along with the items because the six columns are re-added on every
        ' reset, which runs on load and on each Find; keeping them would duplicate the columns.
        RecipientsListView.Columns.Clear()

        ''Set the properties of the list view...
        RecipientsListView.View = View.Details
        ' Editing is turned off so the Name cell, which is the text the To, Cc and Bcc buttons
        ' append, cannot be changed by the user.
        RecipientsListView.LabelEdit = False
        ' Keeps the selected row highlighted while focus moves to the To, Cc, Bcc or Properties
        ' buttons.
        RecipientsListView.HideSelection = False
        RecipientsListView.FullRowSelect = True
        ' Several rows can be selected, but every button handler uses only SelectedItems(0).
        RecipientsListView.MultiSelect = True
        ' FindRecipients uses the image keys "user", "group" and "contact", so RecipientIcons
        ' needs images under those keys for the icons to show.
        RecipientsListView.SmallImageList = RecipientIcons

        ' The column order must match the order in which FindRecipients adds subitems: cn as the
        ' item text, then phone, alias, office, title and company.
        RecipientsListView.Columns.Add("", "Name", 75)
        RecipientsListView.Columns.Add("", "Phone", 75)
        RecipientsListView.Columns.Add("", "Alias", 75)
        RecipientsListView.Columns.Add("", "Office", 75)
        RecipientsListView.Columns.Add("", "Job Title", 75)
        RecipientsListView.Columns.Add("", "Company", 75)

        ' Evaluated on load and again on every Find, so a box assigned later takes effect at the
        ' next reset.
        If rchCCRichText Is Nothing Then
            CcButton.Enabled = False
        Else
            CcButton.Enabled = True
        End If

        If rchBCCRichText Is Nothing Then
            BccButton.Enabled = False
        Else
            BccButton.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Resets the list, builds the filter from scope and fields, runs the search, then selects the
    ''' first result.
    ''' </summary>
    Private Sub FindButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click

        'Defines the type of object whose properties will be retrieved.
        Dim strLdapString As String = String.Empty
        Dim strAddFilterString As String = ""

        'Initialise the form
        InitialiseFormToDefault()

        'Pick the ldap filter for the selected address list
        If SearchScopeComboBox.Items(SearchScopeComboBox.SelectedIndex) = "All Global Address List" Then
            ' This scope ORs four clauses: users that have homeMDB or msExchHomeServerName, users
            ' with a mailnickname but neither attribute, groups with a mailnickname, and person
            ' contacts. The other scopes reuse parts of this filter.
            strLdapString = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" & _
             "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))" & _
             "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))" & _
         "(&(objectCategory=person)(objectClass=contact)))"
        ElseIf SearchScopeComboBox.Items(SearchScopeComboBox.SelectedIndex) = "All Users" Then
            ' The first two clauses of the global list filter, so users both with and without
            ' those home attributes.
            strLdapString = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" & _
               "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*))))))"
        ElseIf SearchScopeComboBox.Items(SearchScopeComboBox.SelectedIndex) = "All Groups" Then
            ' The group clause of the global list filter on its own.
            strLdapString = "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"
        ElseIf SearchScopeComboBox.Items(SearchScopeComboBox.SelectedIndex) = "All Contacts" Then
            ' The contact clause of the global list filter on its own.
            strLdapString = "(&(objectCategory=person)(objectClass=contact))"

        End If

        'Calls a function which gets the search criteria entered in the textboxes of the form.
        strAddFilterString = GetAdditionalFilterString()
        ' The field terms are concatenated without an operator, so wrapping them here ANDs them
        ' with the scope. Example: "All Contacts" with last name "Sm" gives
        ' "(&(&(objectCategory=person)(objectClass=contact))(sn=Sm*))".
        If Not String.IsNullOrEmpty(strAddFilterString) Then
            strLdapString = "(&" & strLdapString & strAddFilterString & ")"
        End If

        'To Get all the entries
        FindRecipients(strLdapString)

        ' Preselects the first result so the To, Cc, Bcc and Properties buttons have a target
        ' without a click.
        If RecipientsListView.Items.Count > 0 Then
            RecipientsListView.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Method returns the search criteria entered in the textboxes of the form.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetAdditionalFilterString() As String
        ' Each filled box adds one prefix-match term. For example, first name "Jo" and city "Oslo"
        ' give "(givenname=Jo*)(l=Oslo*)", with terms always in the fixed order of these checks.
        Dim ldap_AdditionalFilter As String = ""

        Try
            ' The emptiness check uses the untrimmed text, so a box holding only spaces still adds
            ' a term, such as "(displayname=*)", which matches any entry that has the attribute.
            If Not String.IsNullOrEmpty(DisplayNameTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(displayname=" + EscapeLdapFilterValue(Trim(DisplayNameTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(LastNameTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(sn=" + EscapeLdapFilterValue(Trim(LastNameTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(TitleTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(title=" + EscapeLdapFilterValue(Trim(TitleTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(CompanyTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(company=" + EscapeLdapFilterValue(Trim(CompanyTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(OfficeTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(physicalDeliveryOfficeName=" + EscapeLdapFilterValue(Trim(OfficeTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(FirstNameTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(givenname=" + EscapeLdapFilterValue(Trim(FirstNameTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(AliasTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(mailNickName=" + EscapeLdapFilterValue(Trim(AliasTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(DepartmentTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(department=" + EscapeLdapFilterValue(Trim(DepartmentTextBox.Text)) + "*)"
            End If
            If Not String.IsNullOrEmpty(CityTextBox.Text) Then
                ldap_AdditionalFilter = ldap_AdditionalFilter + "(l=" + EscapeLdapFilterValue(Trim(CityTextBox.Text)) + "*)"
            End If
        Catch excp As Exception
            ' On any exception the error is logged and an empty string is returned, so the search
            ' runs with the scope filter alone.
            DirectoryServiceHelper.WriteToLogFile(errsource, "GetAdditionalFilterString", excp.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
            Return ""
        End Try

        Return (ldap_AdditionalFilter)

    End Function

    ''' <summary>
    ''' Escapes the characters that have a special meaning in an ldap filter value.
    ''' </summary>
    Private Function EscapeLdapFilterValue(ByVal value As String) As String
        ' Replaces backslash, asterisk, both parentheses and NUL with a backslash and two hex
        ' digits, so typed text cannot change the filter structure. Example: "a*(b" becomes
        ' "a\2a\28b", and only the wildcard appended by the caller stays active.
        Dim escaped As New System.Text.StringBuilder()
        For Each ch As Char In value
            Select Case ch
                Case "\"c
                    escaped.Append("\5c")
                Case "*"c
                    escaped.Append("\2a")
                Case "("c
                    escaped.Append("\28")
                Case ")"c
                    escaped.Append("\29")
                Case ChrW(0)
                    escaped.Append("\00")
                Case Else
                    escaped.Append(ch)
            End Select
        Next
        Return escaped.ToString()
    End Function


    ''' <summary>
    ''' This method searches the AD and populates the list view with the found entries...
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindRecipients(ByVal ldapstring As String)

        'default nc
        Dim defaultNC As String = String.Empty
        ' The naming context that helper returns is bound with empty credentials and secure
        ' authentication, so the search runs as the current user.
        Dim strSelectedNC As String = String.Empty

        'Boolean flag
        Dim bimportusers As Boolean = False

        'Encapsulated Root Entry
        Dim objRootEntry As DirectoryEntry = Nothing

        'Encapsulated Directory search object.
        Dim objDirectorySearcher As DirectorySearcher = Nothing

        'Search results collection
        Dim colSearchResults As SearchResultCollection = Nothing
        Dim objUserSearchResult As SearchResult
        Dim objListViewItem As ListViewItem

        Dim i As Integer
        Dim Mailtype As String

        Try
            'Retrieves the Naming context of the server.
            defaultNC = DirectoryServiceHelper.GetDefalutNamingContext("")

            ' The searcher covers the whole subtree under the naming context and loads only the
            ' seven listed attributes, which are the only ones read below.
            If DirectoryServiceHelper.OpenDirectoryEntryObject(defaultNC, String.Empty, String.Empty, AuthenticationTypes.Secure, objRootEntry) = True Then
                If DirectoryServiceHelper.OpenDirectorySearcher(objRootEntry, SearchScope.Subtree, _
                                                New String() {"cn", "mail", "telephoneNumber", "mailNickName", "physicalDeliveryOfficeName", "title", "company"}, ldapstring, objDirectorySearcher) Then
                    ' The result collection holds directory resources, so it is disposed in
                    ' Finally whether or not the loop completes.
                    colSearchResults = objDirectorySearcher.FindAll

                    If colSearchResults.Count > 0 Then
                        NoEntriesLabel.Visible = False

                        ' Results are read by index.
                        For i = 0 To colSearchResults.Count - 1
                            objUserSearchResult = colSearchResults(i)

                            'Sets the Objects to the Appropriate Image List Keys..
                            Using objEntry As DirectoryEntry = objUserSearchResult.GetDirectoryEntry
                                ' The schema class of each entry picks the image key; anything
                                ' other than "user" or "group" is shown with the "contact" icon.
                                ' The Using block releases each bound entry straight away.
                                If objEntry.SchemaClassName.ToLower = "user" Then
                                    Mailtype = "user"
                                ElseIf objEntry.SchemaClassName.ToLower = "group" Then
                                    Mailtype = "group"
                                Else
                                    Mailtype = "contact"
                                End If
                            End Using

                            ' Entries without a mail attribute get an empty key, so several rows
                            ' can share the empty Name that PropertiesButton_Click passes on as
                            ' the address.
                            Dim strMail As String = ""
                            If objUserSearchResult.Properties.Contains("mail") = True Then
                                strMail = objUserSearchResult.Properties("mail").Item(0).ToString()
                            End If
                            ' Item key is the mail address, text is cn and image key is the entry
                            ' type; Name is later read as the e-mail and Text as the display name.
                            objListViewItem = RecipientsListView.Items.Add(strMail, _
                            objUserSearchResult.Properties("cn").Item(0).ToString(), Mailtype)

                            'phone
                            If objUserSearchResult.Properties.Contains("telephoneNumber") = True Then
                                ' A missing attribute still adds an empty subitem so the following
                                ' columns stay aligned; only the first value of a multi-valued
                                ' attribute is shown.
                                objListViewItem.SubItems.Add(objUserSearchResult.Properties("telephoneNumber").Item(0).ToString())
                            Else
                                objListViewItem.SubItems.Add("")
                            End If

                            'alias
                            If objUserSearchResult.Properties.Contains("mailNickName") = True Then
                                objListViewItem.SubItems.Add(objUserSearchResult.Properties("mailNickName").Item(0).ToString())
                            Else
                                objListViewItem.SubItems.Add("")
                            End If

                            'office
                            If objUserSearchResult.Properties.Contains("physicalDeliveryOfficeName") = True Then
                                objListViewItem.SubItems.Add(objUserSearchResult.Properties("physicalDeliveryOfficeName").Item(0).ToString())
                            Else
                                objListViewItem.SubItems.Add("")
                            End If

                            'job title 
                            If objUserSearchResult.Properties.Contains("title") = True Then
                                objListViewItem.SubItems.Add(objUserSearchResult.Properties("title").Item(0).ToString())
                            Else
                                objListViewItem.SubItems.Add("")
                            End If

                            'company
                            If objUserSearchResult.Properties.Contains("company") = True Then
                                objListViewItem.SubItems.Add(objUserSearchResult.Properties("company").Item(0).ToString())
                            Else
                                objListViewItem.SubItems.Add("")
                            End If

                            objUserSearchResult = Nothing
                        Next i

                    ElseIf colSearchResults.Count = 0 Then
                        ' The label is the only feedback for an empty result.
                        NoEntriesLabel.Visible = True
                    End If
                End If
            End If
        Catch excp As Exception
            ' Errors are logged rather than shown; rows added before the failure stay in the list.
            DirectoryServiceHelper.WriteToLogFile(errsource, "FindRecipients", excp.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
        Finally
            ' Runs on success, on failure and when either helper returned False, releasing the
            ' results, then the searcher, then the root entry, each only if it was created.
            If colSearchResults IsNot Nothing Then
                colSearchResults.Dispose()
            End If
            If objDirectorySearcher IsNot Nothing Then
                objDirectorySearcher.Dispose()
            End If
            If objRootEntry IsNot Nothing Then
                objRootEntry.Close()
            End If
            objDirectorySearcher = Nothing
            objRootEntry = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Inserts "; " only when the box already has text, so adding "Bob" to "Ann" gives "Ann; Bob".
    ''' The name is written underlined in WindowText at the end, then the caret moves past it with a
    ''' regular font so anything typed afterwards is not underlined.
    ''' </summary>
    Private Sub AddToRichText(ByVal strName As String, ByRef richText As RichTextBox)

        If richText.Text.Length > 0 Then
            richText.AppendText("; ")
        End If
        Dim font As New Font(Control.DefaultFont, FontStyle.Underline)
        richText.SelectionStart = richText.Text.Length
        richText.SelectionColor = SystemColors.WindowText
        richText.SelectionFont = font
        richText.SelectedText = strName

        font = New Font(Control.DefaultFont, FontStyle.Regular)
        richText.SelectionStart = richText.Text.Length
        richText.SelectionFont = font

    End Sub

    ''' <summary>
    ''' Only the first selected row is added, even when several are selected.
    ''' </summary>
    Private Sub ToButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToButton.Click
        If RecipientsListView.SelectedItems.Count > 0 Then
            AddToRichText(RecipientsListView.SelectedItems(0).Text, rchToRichText)
        End If
    End Sub

    Private Sub CcButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CcButton.Click
        If RecipientsListView.SelectedItems.Count > 0 Then
            AddToRichText(RecipientsListView.SelectedItems(0).Text, rchCCRichText)
        End If
    End Sub

    Private Sub BccButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BccButton.Click
        If RecipientsListView.SelectedItems.Count > 0 Then
            AddToRichText(RecipientsListView.SelectedItems(0).Text, rchBCCRichText)
        End If
    End Sub


    ''' <summary>
    ''' Opens the details dialog modally, passing cn as the display name and the item key as the
    ''' e-mail, then disposes it once it closes.
    ''' </summary>
    Private Sub PropertiesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesButton.Click
        Try
            If RecipientsListView.SelectedItems.Count > 0 Then
                Dim frmObj As New ContactDetailsDialog

                frmObj.DisplayName = RecipientsListView.SelectedItems(0).Text
                frmObj.EMail = RecipientsListView.SelectedItems(0).Name
                frmObj.ShowDialog()
                frmObj.Dispose()
                frmObj = Nothing 'To release memory
            End If
        Catch excp As Exception
            DirectoryServiceHelper.WriteToLogFile(errsource, "PropertiesButton_Click", excp.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
        End Try
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reselects the first selected row on key or mouse press; MouseUp then selects whichever row
    ''' has focus, so the clicked row ends up selected.
    ''' </summary>
    Private Sub RecipientsListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RecipientsListView.KeyDown
        If RecipientsListView.SelectedItems.Count > 0 Then
            RecipientsListView.SelectedItems(0).Selected = True
        End If
    End Sub

    Private Sub RecipientsListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecipientsListView.MouseDown
        If RecipientsListView.SelectedItems.Count > 0 Then
            RecipientsListView.SelectedItems(0).Selected = True
        End If
    End Sub

    Private Sub RecipientsListView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecipientsListView.MouseUp
        If RecipientsListView.FocusedItem IsNot Nothing Then
            RecipientsListView.FocusedItem.Selected = True
        End If
    End Sub

#End Region

End Class
End Namespace
