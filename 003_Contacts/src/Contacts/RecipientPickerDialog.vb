' Lets the user pick one or more directory objects of one object class from an LDAP server and
' hands the picks back through RecipientObjectsInfo. The first activation, Find Now, Enter in the
' search box and Clear each call EnumerateRecipients. That method reads the default naming context
' from rootDSE and runs a new DirectoryQuery on a worker thread. The query's ResultFound and
' SearchCompleted events arrive on that thread and are marshalled with Invoke to OnRecipientData
' and OnSearchCompleted. Those two add rows to the list view in batches and then restore the
' controls. Stopping only sets the flag on the current query object.
Imports System.Collections.ObjectModel
Imports System.DirectoryServices
Imports Pelvera.DirectoryServices

Namespace Contacts
Friend Class RecipientPickerDialog

#Region "--Member Data--"
    Private WithEvents bkgSearch As New DirectoryQuery
    Private m_RecipientsAttribute As Collection(Of RecipientSelectionInfo)
    Private m_strI2CLogFileName As String
    Private m_blnDialogLoaded As Boolean
    Private m_strServerNameWithPortNo As String
    Private m_strOrganizationName As String
    Private m_strRecipientObjectClassName As String
    Private m_strUserName As String
    Private m_strPassword As String
    Private m_lstViewObjectArray() As System.Windows.Forms.ListViewItem
    Private m_ThreadIncrementBar As System.Threading.Thread
#End Region

#Region "--Constructor--"
    ''' <summary>
    ''' Only stores the connection settings; no directory call is made until the form is first
    ''' activated.
    ''' </summary>
    Sub New(ByVal strServerNameWithPortNo As String, ByVal strOrganizationName As String, ByVal strRecipientObjectClassName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal lngHandle As Long)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        m_strServerNameWithPortNo = strServerNameWithPortNo
        m_strOrganizationName = strOrganizationName
        m_strRecipientObjectClassName = strRecipientObjectClassName
        m_strUserName = strUserName
        m_strPassword = strPassword
    End Sub
#End Region

#Region "--Properties--"
    ''' <summary>
    ''' Holds the selection after OK is pressed, one entry per selected row; before that it returns
    ''' whatever the caller set, or Nothing.
    ''' </summary>
    Public Property RecipientObjectsInfo() As System.Collections.ObjectModel.Collection(Of RecipientSelectionInfo)
        Get
            Return m_RecipientsAttribute
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of RecipientSelectionInfo))
            m_RecipientsAttribute = value
        End Set
    End Property
#End Region

#Region "--Methods--"
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim objListviewItem As ListViewItem                                                 ' objListviewItem is used to store the listview item's information temporarily.
        Dim objRecipientInfo As RecipientSelectionInfo
        If RecipientsListView.SelectedItems.Count > 0 Then
            ' Each OK replaces the collection rather than adding to it, so only the rows selected
            ' at that moment are returned.
            m_RecipientsAttribute = Nothing
            m_RecipientsAttribute = New Collection(Of RecipientSelectionInfo)
            For Each objListviewItem In RecipientsListView.SelectedItems
                objRecipientInfo = New RecipientSelectionInfo()
                objRecipientInfo.Name = objListviewItem.Text
                ' The second column holds the distinguishedName that
                ' SearchResultsProvider_ResultFound put there, not a display path.
                objRecipientInfo.ObjectPath = objListviewItem.SubItems(1).Text
                m_RecipientsAttribute.Add(objRecipientInfo)
                objRecipientInfo = Nothing
            Next objListviewItem
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' The search is flagged to stop before closing so no more results are marshalled onto
            ' a form that is going away.
            bkgSearch_StopSearch()
            Me.Close()
        Else
            MessageBox.Show("Select atleast one object to proceed", "Recipient Picker", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        bkgSearch_StopSearch()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmRecipientsPicker_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires every time the form regains focus; the flag limits the initial full
        ' enumeration to the first activation.
        If m_blnDialogLoaded = False Then
            m_blnDialogLoaded = True
            ProgressBar.Visible = True
            EnumerateRecipients(String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Called from Load, so the columns exist before the first search result arrives; column 0 gets
    ''' the name and column 1 the distinguished name.
    ''' </summary>
    Private Sub CreateListView()
        With RecipientsListView
            .Items.Clear()
            .Columns.Clear()
            .View = Windows.Forms.View.Details
            .LabelEdit = False
            .HideSelection = False
            .FullRowSelect = True
            .MultiSelect = True
            .SmallImageList = imgListReports
            ' List View Columns
            .Columns.Add("", "Name", 150)
            .Columns.Add("", "Organizational Unit", 200)
        End With
    End Sub

    ''' <summary>
    ''' An empty strSearchObjectName lists every object of the class; otherwise the given filter
    ''' clause narrows it.
    ''' </summary>
    Private Sub EnumerateRecipients(ByVal strSearchObjectName As String)
        Dim dirEntry As DirectoryEntry
        Dim strLDAPPath As String
        Dim strConfigPath As String
        Dim strFilterString As String = String.Empty
        Dim strSearchPath As String = String.Empty
        strLDAPPath = String.Empty
        strConfigPath = String.Empty
        strFilterString = String.Empty
        strSearchPath = String.Empty
        dirEntry = Nothing
        Try
            ' Without a class name no filter can be built, so the method logs and returns with the
            ' progress bar still shown.
            If String.IsNullOrEmpty(m_strRecipientObjectClassName) Then
                DirectoryServiceHelper.WriteToLogFile("DirectoryServices", "EnumerateRecipients", "ReceipientObjectClassName can not be Empty", m_strI2CLogFileName, 0L)
                Return
            End If
            strFilterString = DirectoryServiceHelper.GetLDAPFilterString(m_strRecipientObjectClassName)
            If Not String.IsNullOrEmpty(strSearchObjectName) Then
                ' The clause goes in before the filter's last character, so if the helper returned
                ' "(&(objectClass=user))" and the clause is "(cn=ab*)", the result is
                ' "(&(objectClass=user)(cn=ab*))".
                strFilterString = strFilterString.Insert(strFilterString.Length - 1, strSearchObjectName)
            End If
            ' An empty filter from the helper ends the call without starting a search.
            If String.IsNullOrEmpty(strFilterString) Then
                Return
            End If
            strLDAPPath = "LDAP://" & m_strServerNameWithPortNo & "/rootDSE"
            'open rootDse
            If DirectoryServiceHelper.OpenDirectoryEntryObject(strLDAPPath, m_strUserName, m_strPassword, AuthenticationTypes.Secure, dirEntry) Then
                ' defaultNamingContext from rootDSE is the domain root, used below as the base of
                ' the search.
                strSearchPath = dirEntry.Properties.Item("defaultNamingContext")(0).ToString
                If Not String.IsNullOrEmpty(strSearchPath) Then
                    strLDAPPath = "LDAP://" & m_strServerNameWithPortNo & "/" & strSearchPath
                    ' The rootDSE entry is closed and cleared here so the Finally block does not
                    ' close it a second time.
                    dirEntry.Close()
                    dirEntry = Nothing
                    ' Each search gets its own query object, so a stopped search that is still
                    ' running cannot feed results or completion into this one.
                    bkgSearch_StopSearch()
                    ' Because bkgSearch is declared WithEvents, assigning a new object moves the
                    ' event handlers off the old one.
                    bkgSearch = New DirectoryQuery
                    With bkgSearch
                        .RootPath = strLDAPPath
                        .FilterString = strFilterString
                        ' Explicit credentials are passed only when a user name was given;
                        ' otherwise the query uses its own defaults.
                        If Not String.IsNullOrEmpty(m_strUserName) Then
                            .UserID = m_strUserName
                            .Password = m_strPassword
                            .IntegratedAuthentication = True
                        End If
                        RecipientsListView.Items.Clear()
                        SelectedObjectLabel.Text = String.Empty
                        ' A page size makes the server return results in pages of 1000, so large
                        ' result sets are not cut off at the server's size limit.
                        .PageSize = 1000
                        ' Only these attributes are fetched; SearchResultsProvider_ResultFound
                        ' reads cn, name and distinguishedName from them.
                        .PropertiesToLoad = New String() {"distinguishedName", "name", "cn", "ADsPath"}
                        ' False here means a search is running: the search box and Find Now are
                        ' disabled and Clear becomes Stop.
                        SetProgressBarState(False)
                        bkgSearch_StopSearch()
                        ' The stop flag must be cleared before the thread starts, or StartSearch
                        ' would begin on a query already marked as stopped.
                        bkgSearch.ISThreadStoped = False
                        ' The worker thread runs StartSearch on the new query object, so the form
                        ' stays responsive while results stream in.
                        m_ThreadIncrementBar = New System.Threading.Thread(AddressOf .StartSearch)
                        m_ThreadIncrementBar.Start()
                    End With
                End If
            End If
        Catch ex As Exception
            DirectoryServiceHelper.WriteToLogFile("BrowseForReceipientsDialog", "EnumerateRecipients", ex.Message, m_strI2CLogFileName, 0L)
        Finally
            If dirEntry IsNot Nothing Then
                dirEntry.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The parameter reads inverted: True restores the idle state and False shows the running
    ''' state.
    ''' </summary>
    Private Sub SetProgressBarState(ByVal blnDisabled As Boolean)
        SearchTextBox.Enabled = blnDisabled
        FindNowButton.Enabled = blnDisabled
        If blnDisabled = False Then
            ClearButton.Text = "Stop"
            ProgressLabel.Text = "Enumerating..."
            ProgressBar.Visible = True
        Else
            ClearButton.Text = "Clear"
            ProgressBar.Visible = False
        End If
    End Sub

    Private Delegate Sub AddRecipientAction(ByVal ObjectName As String, ByVal ObjectPath As String)
    ''' <summary>
    ''' Runs on the worker thread. Results lacking either cn or distinguishedName are skipped, and
    ''' an empty cn falls back to name.
    ''' </summary>
    Private Sub SearchResultsProvider_ResultFound(ByVal dirResults As System.DirectoryServices.SearchResult) Handles bkgSearch.ResultFound
        Dim objListItem As New ListViewItem
        Dim strCommonName As String = String.Empty
        Dim strObjectLDAPPath As String = String.Empty
        If dirResults.Properties.Contains("cn") And dirResults.Properties.Contains("distinguishedName") Then
            If String.IsNullOrEmpty(dirResults.Properties("cn")(0).ToString) Then
                strCommonName = dirResults.Properties("name")(0).ToString
            Else
                strCommonName = dirResults.Properties("cn")(0).ToString
            End If
            strObjectLDAPPath = dirResults.Properties("distinguishedName")(0).ToString
            Dim objDelegate As New AddRecipientAction(AddressOf OnRecipientData)
            ' Invoke is synchronous, so the worker waits until the UI thread has buffered the row
            ' before it handles the next result.
            Me.Invoke(objDelegate, New Object() {strCommonName, strObjectLDAPPath})
        End If
    End Sub

    ''' <summary>
    ''' Rows are gathered in m_lstViewObjectArray and added to the list view in one AddRange, not
    ''' one at a time.
    ''' </summary>
    Private Sub OnRecipientData(ByVal ObjectName As String, ByVal ObjectPath As String)
        Dim objListItem As New ListViewItem
        If m_lstViewObjectArray Is Nothing Then
            ' ReDim Preserve on a Nothing array creates a one-element array, index 0.
            ReDim Preserve m_lstViewObjectArray(0)
            objListItem.Text = ObjectName
            ' The image list is looked up by the class name, so an image keyed by that class name
            ' supplies the row's icon.
            objListItem.ImageKey = m_strRecipientObjectClassName
            objListItem.SubItems.Add(ObjectPath)
            m_lstViewObjectArray(m_lstViewObjectArray.GetUpperBound(0)) = objListItem
        Else
            ReDim Preserve m_lstViewObjectArray(m_lstViewObjectArray.GetUpperBound(0) + 1)
            objListItem.Text = ObjectName
            objListItem.ImageKey = m_strRecipientObjectClassName
            objListItem.SubItems.Add(ObjectPath)
            m_lstViewObjectArray(m_lstViewObjectArray.GetUpperBound(0)) = objListItem
            ' Upper bound 299 means 300 buffered rows. At that size they are flushed and the count
            ' label is updated; a new buffer starts with the next row.
            If m_lstViewObjectArray.GetUpperBound(0) >= 299 Then
                RecipientsListView.Items.AddRange(m_lstViewObjectArray)
                ProgressLabel.Text = RecipientsListView.Items.Count & " object(s) found."
                m_lstViewObjectArray = Nothing
            End If
        End If
        objListItem = Nothing
    End Sub

    Private Delegate Sub FinishSearchAction()
    ''' <summary>
    ''' Raised on the worker thread when the query finishes, so the UI work is marshalled the same
    ''' way as results.
    ''' </summary>
    Private Sub SearchResultsProvider_SearchCompleted() Handles bkgSearch.SearchCompleted
        Dim objDelegate As New FinishSearchAction(AddressOf OnSearchCompleted)
        Me.Invoke(objDelegate)
    End Sub

    Private Sub OnSearchCompleted()
        Me.ProgressBar.Visible = False
        ' Rows left in a partial batch of fewer than 300 are flushed here; without this the last
        ' rows of every search would never appear.
        If m_lstViewObjectArray IsNot Nothing Then
            RecipientsListView.Items.AddRange(m_lstViewObjectArray)
            ProgressLabel.Text = RecipientsListView.Items.Count & " object(s) found."
            m_lstViewObjectArray = Nothing
        End If
        If RecipientsListView.Items.Count = 0 Then
            NoDataLabel.Visible = True
            NoDataLabel.BringToFront()
            ProgressLabel.Text = String.Empty
        Else
            ' Selecting the first row raises SelectedIndexChanged, which enables OK and updates
            ' the selection label.
            RecipientsListView.Items(0).Selected = True
            NoDataLabel.Visible = False
            NoDataLabel.SendToBack()
        End If
        SetProgressBarState(True)
    End Sub

    Private Sub frmRecipientsPicker_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        bkgSearch_StopSearch()
    End Sub

    Private Sub BrowseForReceipientsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        CreateListView()
    End Sub

    ''' <summary>
    ''' OK is enabled only while at least one row is selected.
    ''' </summary>
    Private Sub RecipientsListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecipientsListView.SelectedIndexChanged
        SelectedObjectLabel.Text = RecipientsListView.SelectedItems.Count & " object(s) selected."
        OkButton.Enabled = RecipientsListView.SelectedItems.Count > 0
    End Sub

    Private Sub FindNowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNowButton.Click
        Dim strSearchCriteriaWithAsterisk As String = String.Empty
        ' Any running search is flagged to stop first; EnumerateRecipients then replaces the query
        ' object anyway.
        bkgSearch_StopSearch()
        NoDataLabel.Visible = False
        If String.IsNullOrEmpty(SearchTextBox.Text) = False Then
            ' The trailing asterisk makes this a prefix match on cn. For example "ab" gives
            ' "(cn=ab*)" and "a(b" gives "(cn=a\28b*)".
            strSearchCriteriaWithAsterisk = "(cn=" & EscapeLdapFilterValue(SearchTextBox.Text.Trim) & "*)"
            ProgressBar.Visible = True
        End If
        ' An empty search box passes an empty clause, which lists every object of the class again.
        EnumerateRecipients(strSearchCriteriaWithAsterisk)
    End Sub

    ''' <summary>
    ''' Backslash is replaced first so the backslashes added for the other characters are not
    ''' escaped again.
    ''' </summary>
    Private Function EscapeLdapFilterValue(ByVal strValue As String) As String
        Return strValue.Replace("\", "\5c").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    Private Sub SearchTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchTextBox.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            FindNowButton_Click(Me.FindNowButton, New System.EventArgs)
        End If
    End Sub

    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ' The button's caption doubles as state: "Stop" means a search is running.
        If ClearButton.Text.ToLower = "Stop".ToLower Then
            bkgSearch_StopSearch()
            ' Calling OnSearchCompleted directly flushes any buffered rows, so results found
            ' before the stop stay visible.
            OnSearchCompleted()
            SetProgressBarState(True)
        Else
            ' Clearing the text and running Find Now repeats the full, unfiltered enumeration.
            SearchTextBox.Clear()
            FindNowButton_Click(Me.FindNowButton, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' This only sets the flag on the current query object and does not wait for the worker thread
    ''' to end.
    ''' </summary>
    Private Sub bkgSearch_StopSearch()
        bkgSearch.ISThreadStoped = True
    End Sub
#End Region

End Class
End Namespace
