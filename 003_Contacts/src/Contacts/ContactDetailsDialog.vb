' Shows a read-only details form for one directory contact. The caller sets DisplayName and EMail,
' then shows the dialog. On first activation the form searches Active Directory for that entry
' through DirectoryServiceHelper and copies the returned attributes into its text boxes. OK and
' Dismiss only set DialogResult and close the form.
Namespace Contacts
Friend Class ContactDetailsDialog

#Region "Variables"
    Private m_DisplayName As String
    Private m_EMail As String
    ''' <summary>
    ''' Activated fires every time the window regains focus, and this flag limits the directory
    ''' query to the first activation.
    ''' </summary>
    Private Loaded As Boolean
#End Region


#Region "Properties"
    ''' <summary>
    ''' Write-only inputs are read only inside the Activated handler, so they must be set before the
    ''' form first activates; later changes update only the title.
    ''' </summary>
    Public WriteOnly Property DisplayName() As String
        Set(ByVal Value As String)
            m_DisplayName = Value
        End Set
    End Property

    Public WriteOnly Property EMail() As String
        Set(ByVal Value As String)
            m_EMail = Value
        End Set
    End Property
#End Region
#Region "Methods"

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Setting DialogResult before Close lets a ShowDialog caller see OK instead of the default
        ' Cancel.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub DismissButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DismissButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Backslash is replaced first so the backslashes added by later replacements are not escaped
    ''' again; for example "a*(b" becomes "a\2a\28b", which keeps user text from changing the
    ''' filter's structure.
    ''' </summary>
    Private Shared Function EscapeLdapValue(ByVal value As String) As String
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    Private Sub PropertiesWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Any failing statement is skipped; for example, indexing (0) on an attribute the entry
        ' lacks throws, and the variable then keeps its previous value.
        On Error Resume Next
        Dim strFirstName As String
        Dim strInitials As String
        Dim strLastName As String
        Dim strDisplayName As String
        Dim strDepartment As String
        Dim strCompany As String
        Dim strTitle As String
        Dim strAlias As String
        Dim strEmail As String
        Dim strTel As String
        Dim strWeb As String
        Dim strParentPath As String = String.Empty
        Dim strSearchQuery As String = String.Empty
        Dim objDirectoryEntry As System.DirectoryServices.DirectoryEntry = Nothing
        Dim objSearcher As System.DirectoryServices.DirectorySearcher = Nothing
        ' The title is reapplied on every activation, outside the Loaded guard.
        Me.Text = m_DisplayName
        If Not Loaded Then
            Loaded = True
            ' Only when both values are present is the entry narrowed by cn and mail; otherwise
            ' the broad filter matches every mail-enabled user, mail-enabled contact-style user
            ' and mail-enabled group.
            If Not String.IsNullOrEmpty(m_DisplayName) And Not String.IsNullOrEmpty(m_EMail) Then
                strSearchQuery = "(&(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))(cn=" & EscapeLdapValue(m_DisplayName) & ")(mail=" & EscapeLdapValue(m_EMail) & "))"
            Else
                strSearchQuery = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))"
            End If
            ' The default naming context supplies the search root, opened with the current Windows
            ' credentials because the user name and password are empty.
            strParentPath = DirectoryServiceHelper.GetDefalutNamingContext("")
            If DirectoryServiceHelper.OpenDirectoryEntryObject(strParentPath, String.Empty, String.Empty, System.DirectoryServices.AuthenticationTypes.Secure, objDirectoryEntry) Then
                ' The searcher loads only these twelve attributes, which covers every name read
                ' below.
                If DirectoryServiceHelper.OpenDirectorySearcher(objDirectoryEntry, System.DirectoryServices.SearchScope.Subtree, New String() {"cn", "mailNickName", "givenName", "initials", "sn", "displayName", "mail", "mobile", "company", "title", "department", "wWWHomePage"}, strSearchQuery, objSearcher) Then
                    Dim results As System.DirectoryServices.SearchResultCollection = objSearcher.FindAll()
                    If results.Count > 0 Then
                        Dim result As System.DirectoryServices.SearchResult
                        ' Each result overwrites the same boxes, so with several matches the last
                        ' one returned is displayed.
                        For Each result In results
                            strFirstName = result.Properties("givenName")(0).ToString
                            strInitials = result.Properties("initials")(0).ToString
                            strLastName = result.Properties("sn")(0).ToString
                            strDisplayName = result.Properties("displayName")(0).ToString
                            strDepartment = result.Properties("department")(0).ToString
                            strCompany = result.Properties("company")(0).ToString
                            strTitle = result.Properties("title")(0).ToString
                            strAlias = result.Properties("mailNickName")(0).ToString
                            strEmail = result.Properties("mail")(0).ToString
                            strTel = result.Properties("mobile")(0).ToString
                            strWeb = result.Properties("wWWHomePage")(0).ToString

                            FirstNameBox.Text = strFirstName
                            InitialsBox.Text = strInitials
                            LastNameBox.Text = strLastName
                            DisplayNameBox.Text = strDisplayName
                            TitleBox.Text = strTitle
                            CompanyBox.Text = strCompany
                            DepartmentBox.Text = strDepartment
                            EmailBox.Text = strEmail
                            AliasBox.Text = strAlias
                            MobileBox.Text = strTel
                            WebpageBox.Text = strWeb
                        Next
                    End If
                    ' The result collection holds unmanaged resources and is disposed before the
                    ' searcher and entry that produced it.
                    results.Dispose()
                End If
                objSearcher.Dispose()
            End If
            ' The entry is closed whenever the query branch ran, including when no searcher was
            ' opened.
            objDirectoryEntry.Close()
        End If
    End Sub

#End Region


End Class
End Namespace
