' Drives a multi-step wizard that collects shared folder and file UNC paths, checks that they all
' sit in one domain, and on Finish either saves a search or prepares a folder permissions report.
' Paths reach ItemListView by three routes: typed in (AddSharePath), loaded from a saved profile
' (LoadProfileShares into AddSharesFromProfile), or picked in the share selection dialog
' (SelectSharesFromEnterprise). The first two routes store each path through AddShareToList.
' AddShareToList keys both the list item and the SharedFolders entry by the lower-cased path, puts
' the domain in the second column, and caps the list at five items in evaluation mode.
' ValidateSharesStep later reads that domain column when step two is entered. The entry routes
' reset _evalLimitWarned before adding, and the shared mGlob.IsInputAlreadyGiven flag is raised on
' activation or enterprise selection and cleared when the form closes.
#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports ReportScheduling

#End Region

Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

#Region " Member Variables "
    ''' <summary>
    ''' Filled only by HandleFinish by stripping "Report" from the report key and converting the
    ''' rest implicitly, so "Report255" becomes 255; text that is not numeric raises an error there,
    ''' which that method's Catch handles.
    ''' </summary>
    Private _reportNumber As Short
    ''' <summary>
    ''' Filled in by SelectSharesFromEnterprise and passed to the share selection dialog;
    ''' HandleFinish marks it as a search report after a loaded search has been saved.
    ''' </summary>
    Private _searchInfo As SearchInfo

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Event for processing the clicks on the UIs
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub HandleFinish(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' The single NextButton acts as both Next and Finish, and its caption picks the branch: a
        ' loaded search is saved again, a new search with a name is saved, and a new search with
        ' no name is turned into a report without saving; any other caption just moves the wizard
        ' forward.
        Try
            Dim StrReportname As String = NameTextBox.Text.Trim

            ' The caption test includes the mnemonic ampersand, so whatever sets the button text
            ' on the last step must write exactly "&Finish" or this branch is never taken.
            If Me.NextButton.Text = "&Finish" And IsSearchLoaded Then
                Cursor.Current = Cursors.WaitCursor

                ' The button stays disabled after Finish, and is turned back on only if an
                ' error occurs.
                Me.NextButton.Enabled = False

                'Do the entire process and display the report
                SaveSearch(False, StrReportname)
                _searchInfo.IsSearchReport = True

            ElseIf Me.NextButton.Text = "&Finish" Then

                ' An empty name is the signal not to save: the report is prepared under a
                ' bracketed display name in place of a stored search.
                If String.IsNullOrEmpty(StrReportname) Then
                    Cursor.Current = Cursors.WaitCursor

                    StrReportname = "<New search(unsaved)>"
                    NextButton.Enabled = False
                    ' Passes mGlob.REPORT_ID directly; InitializeReport copied the same value into
                    ' _permissionInfo.ReportKey at load, so the two match unless something changes
                    ' either one in between.
                    PrepareFolderPermissionsReport(mGlob.REPORT_ID, ItemListView, TypeComboBox, StrReportname)
                Else
                    Cursor.Current = Cursors.WaitCursor

                    NextButton.Enabled = False

                    SaveSearch(False, StrReportname)
                End If

                ' for selecting and applying CAP
                If Not _permissionInfo.ReportKey = "" Then
                    ' Replace yields a String that is converted implicitly to Short, for example
                    ' "Report255" to "255" to 255; a key whose remaining text is not a number
                    ' raises an error that falls into the Catch below.
                    _reportNumber = Replace(_permissionInfo.ReportKey, "Report", "")
                End If
                Cursor.Current = Cursors.WaitCursor

            Else
                'shows the relevant wizard step on clicking the next button
                gofront()

            End If

        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the exception, so Err.Number and
            ' Err.Description describe it; the cursor is restored and the button re-enabled so the
            ' user can try Finish again.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "save search")
            Cursor.Current = Cursors.Default
            NextButton.Enabled = True
            MsgBox("An error occurred while saving the search or preparing the report." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End Try
    End Sub


    ''' <summary>
    ''' Subroutine to validate the contents of different tabs in the wizard
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ValidateSharesStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepTwoPage.Enter
        ' Runs every time step two is entered and checks the domain column of the list: each row
        ' is compared with the next, ignoring case, so once all adjacent pairs match every row
        ' shares one domain. Example with domains "A", "a", "B": rows 0 and 1 match, rows 1 and 2
        ' differ, so the message is shown and the wizard goes back to step one.
        Dim blnDialogValue As Boolean
        Dim shtItemCount As Integer
        Dim ShtCounter As Integer
        Dim strPathName As String = String.Empty
        Dim strBuffer As New List(Of String)

        shtItemCount = ItemListView.Items.Count
        ShtCounter = 0
        Try
            strBuffer.Clear()

            For ShtCounter = 0 To shtItemCount - 1
                ' SubItems(1) is the domain column that AddShareToList inserts right after the
                ' path text; a row with an empty domain therefore differs from any row that has
                ' one.
                strBuffer.Add(ItemListView.Items(ShtCounter).SubItems(1).Text)
            Next

            For ShtCounter = 0 To shtItemCount - 1
                ' Equivalent to ShtCounter + 1 <= shtItemCount - 1, meaning a next row exists, so
                ' strBuffer(ShtCounter + 1) stays in range; with three rows only positions 0 and 1
                ' are compared.
                If Not shtItemCount - 1 < ShtCounter + 1 Then
                    If Not String.Equals(strBuffer(ShtCounter).ToString(), strBuffer((ShtCounter + 1)).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        blnDialogValue = False
                        MsgBox("For the Apply CAP feature, you must enter shares from the same domain.", MsgBoxStyle.Information, "NTFS Security Manager")
                        ' If the domain is other than share is used go to selection tab.
                        StepTabs.SelectTab(0)
                        Me.BackButton.Enabled = False

                        Return
                    End If
                End If
            Next


            ' With an empty list both loops run from 0 to -1 and do nothing, so this is the only
            ' check that catches the empty case.
            If shtItemCount = 0 Then  ' If no items entered in the list.
                MsgBox("Add at least one share/folder to the list.", MsgBoxStyle.Information, "NTFS Security Manager")
                StepTabs.SelectTab(0)
                Me.BackButton.Enabled = False
            Else
                lblStep.Text = "Step 2 of 4: Select Central Access Policy"
                lblDescrip.Text = "Select a Central Access Policy to apply to the share(s)/folder(s). Click Change to view the available Central Access Policies that can be applied to the selected objects."
                BackButton.Enabled = True
            End If


        Catch ex As Exception
            ' On error the problem is only logged and the wizard stays on step two.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CheckDomainName")
        Finally
            strPathName = Nothing
            strBuffer = Nothing
            blnDialogValue = Nothing
            shtItemCount = Nothing
            ShtCounter = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Event initiated while selecting which tab is being opened
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub ShowFirstStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepOnePage.Enter
        ' Runs on every entry to step one, including when ValidateSharesStep sends the user back,
        ' so the caption and Back state are always reset here.
        NextButton.Text = "&Next"
        BackButton.Enabled = False
        lblStep.Text = "Step 1 of 4: Select Shared Folder(s)/File(s)"
        lblDescrip.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file."
    End Sub


    ''' <summary>
    ''' Event to mark the input as given when the selection tab holds no shares
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub CheckInputAlreadyGiven(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs on each activation but raises the shared flag only when all conditions hold: report
        ' key "Report255", a new search rather than a loaded one, the form visible, the first tab
        ' (text "1") selected, and an empty list. Once raised, the flag stays set until
        ' ResetInputFlag clears it on close.
        If _permissionInfo.ReportKey = "Report255" And IsSearchLoaded = False Then

            If mGlob.IsInputAlreadyGiven = False Then

                If Me.Visible Then

                    'TFS # 353, 354
                    On Error Resume Next
                    ' From here to the end of the method runtime errors are ignored, including one
                    ' from SelectedTab being Nothing.
                    If Me.StepTabs.SelectedTab.Text = "1" Then

                        Dim ObjResults As Object = New Object

                        If ItemListView.Items.Count = 0 Then

                            mGlob.IsInputAlreadyGiven = True

                        End If

                    End If

                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Event for reseting the variable after the form is closed
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub ResetInputFlag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' mGlob is shared beyond this form, so clearing the flag on close lets the next opening of
        ' the wizard start with the flag cleared.
        mGlob.IsInputAlreadyGiven = False
    End Sub

    ''' <summary>
    ''' Event for processing closure of the form If any changes pending.
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub ConfirmClose(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Asks for confirmation only when _permissionInfo.IsDialogCancelled is already True.
        ' Answering No cancels the close, keeps the flag set and sets the form result to Cancel;
        ' answering Yes, or having the flag unset, lets the form close with no prompt.
        Dim objResult As DialogResult
        Dim blnCancelClick As Boolean
        blnCancelClick = _permissionInfo.IsDialogCancelled
        If blnCancelClick = True Then
            objResult = MessageBox.Show("Are you sure you want to close the Apply CAP wizard?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If objResult = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                _permissionInfo.IsDialogCancelled = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If

    End Sub

#End Region

#Region " Control Events "


#End Region

#Region " Functions "


#End Region

#Region " AddSharePath "

    ''' <summary>
    ''' Event fired when clicking on the add button of the screen
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub AddSharePath(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepThreeButton.Click
        ' Adds the typed path in this order: trim, drop one trailing backslash, check the UNC
        ' format, reject a duplicate, resolve the computer's domain, confirm the path exists as a
        ' directory or file, add it, then enable step four and clear the box. Any runtime error
        ' jumps to ErrHandler, which only logs it.
        On Error GoTo ErrHandler
        Dim strComputername As String = String.Empty
        Dim strPathName As String = String.Empty
        Dim strErrMessage As String = String.Empty
        Dim strErrDescription As String = String.Empty
        Dim strErrData As Object = Nothing
        Dim strError As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strUncPath As String = String.Empty
        ' Declared Boolean, so the 0 initialiser converts to False.
        Dim LngRetStatus As Boolean = 0

        strDomainName = String.Empty
        strError = String.Empty

        strUncPath = Trim(PageNameTextBox.Text)

        ' Cleared before each add so that, in evaluation mode, AddShareToList shows its five-item
        ' limit message at most once for this add.
        _evalLimitWarned = False

        ' Only one trailing backslash is removed, for example "\\srv\share\" becomes
        ' "\\srv\share", and this happens before the duplicate check so both spellings count as
        ' the same path.
        If Strings.Right(strUncPath, 1) = "\" Then
            strUncPath = Mid$(strUncPath, 1, Len(strUncPath) - 1)
        End If

        ' Check for the existence of the unc path
        If Not DomainTreeHelpers.IsValidUNCPath(strUncPath) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "NTFS Security Manager")
            Exit Sub
        Else
            ' Check if the unc path already exists
            If DomainTreeHelpers.ListItemPresent(Me.ItemListView, strUncPath) = True Then
                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "NTFS Security Manager")
                Exit Sub
            End If
        End If

        ' Added to handle unc paths of type \\computeripaddress\sharename
        If Not GB_FullVersion Then
            ' Outside the full version this block and the next one both resolve the domain, so the
            ' lookup runs twice and the second call's results are the ones used.
            If mGlob.GetComputerNameFromUncPath(strUncPath, strComputername) Then

                ' On success strDomain and strShareName are read afterwards; on failure strErrData
                ' is inspected for the message to show.
                LngRetStatus = mGlob.GetComputerDomainName(strComputername, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strShareName, strErrData)
                If LngRetStatus = True Then
                    If mGlob.ISEmpty(strDomain) = True Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    strError = "An unknown error occurred."
                    If Not IsNothing(strErrData) Then
                        ' strErrData is treated as an indexable result whose element 1 holds the
                        ' error text shown to the user; if it is Nothing the generic text set just
                        ' above is used.
                        strError = strErrData(1)
                        strErrData = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf _
                           & "The following error occurred while connecting to " & Trim(strComputername) & ":" _
                           & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
        End If

        ' If it is of the form \\computername\sharename
        ' then determine the domain to which the computer belongs
        If mGlob.GetComputerNameFromUncPath(strUncPath, strComputername) Then
            ' Added below code to handle UNC paths of type \\computeripaddress\sharename
            Dim strUsername As String = Nothing
            Dim strPassword As String = Nothing
            ' Both credentials are passed as Nothing.
            LngRetStatus = mGlob.GetComputerDomainName(strComputername, strUsername, strPassword, True, Me.Handle.ToInt32, strDomain, strShareName, strErrData)
            If LngRetStatus = True Then
                If mGlob.ISEmpty(strDomain) = True Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            Else
                strError = "An unknown error occurred."
                If Not IsNothing(strErrData) Then
                    strError = strErrData(1)
                    strErrData = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf _
                       & "The following error occurred while connecting to " & Trim(strComputername) & ":" _
                       & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub
            End If
        End If

        ' If a share name is specified, then check if the object exists
        ' and if it does, then add it to the Share collection.


        If Not mGlob.ISEmpty(strDomain) And Not mGlob.ISEmpty(strShareName) Then

            ' The domain is stored with the path only when both the domain and the share name were
            ' resolved; otherwise the path is stored with an empty domain, which
            ' ValidateSharesStep will treat as a different domain from any named one.
            Dim strDomainShare As String = String.Empty

            strDomainShare = "D" & strDomain & "\" & strShareName

            ' Even a path with a valid format must exist on disk as a directory or a file before
            ' it is listed.
            If (Not System.IO.Directory.Exists(strUncPath)) And (Not System.IO.File.Exists(strUncPath)) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "NTFS Security Manager")
                ' Jumping to ReleaseData skips the step-four update and leaves the typed text in
                ' place so it can be corrected.
                GoTo ReleaseData
            Else
                AddShareToList(Me.ItemListView, strUncPath, SharedFolders, strDomain)
            End If

        Else
            ' If a share name is not specified, then add it to the collection.
            ' But this will happen only if the object specified by UNC Path exists.
            If (Not System.IO.Directory.Exists(strUncPath)) And (Not System.IO.File.Exists(strUncPath)) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "NTFS Security Manager")
                GoTo ReleaseData
            Else
                AddShareToList(Me.ItemListView, strUncPath, SharedFolders, "")
            End If
        End If

        ' Step four is reachable only while at least one path is listed.
        StepFourButton.Enabled = (Me.ItemListView.Items.Count > 0)

        PageNameTextBox.Text = Nothing
ReleaseData:
        If Not IsNothing(strErrData) Then
            strErrData = Nothing
        End If

        ' Stops the normal path from running on into ErrHandler.
        Exit Sub
ErrHandler:

        ' Error handling
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "btnAdd_Click")

    End Sub

#End Region

    ''' <summary>
    ''' Ignores the placeholder entry and empty text; any other profile name has its saved shares
    ''' loaded and passed to AddSharesFromProfile. The step-four button is recalculated afterwards
    ''' unless an exception was thrown.
    ''' </summary>
    Private Sub LoadProfileShares(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectionComboBox.SelectedIndexChanged
        Dim strResult As String
        Dim dctShares As New List(Of ShareDomainWrapper)
        Try
            If SelectionComboBox.Items.Count > 0 Then
                If SelectionComboBox.Text.ToString = "--Select a Profile--" OrElse SelectionComboBox.Text.ToString = "" Then
                    strResult = Nothing
                Else
                    strResult = SelectionComboBox.Text
                End If


                If strResult Is Nothing = False Then
                    DomainTreeHelpers.GetSavedShareFolders(SelectionComboBox.Text, dctShares)
                    AddSharesFromProfile(Me.ItemListView, dctShares)
                End If
            End If

            StepFourButton.Enabled = (Me.ItemListView.Items.Count > 0)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "cmbScanProfile")
        End Try
    End Sub

#Region " AddSharesFromProfile "

    ''' <summary>
    ''' This sub is used to add the shares from Profile Selection
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="dctUserAccounts"></param>
    ''' <remarks></remarks>
    Public Sub AddSharesFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))


        ' Applies the same checks as AddSharePath to each profile entry, but paths already listed
        ' or missing on disk are skipped silently. An invalid UNC path or a failed domain lookup
        ' stops the whole import and resets the combo text, while paths added before that point
        ' stay in the list.
        Dim strComputername As String = String.Empty
        Dim strPathName As String = String.Empty
        Dim strErrMessage As String = String.Empty
        Dim strErrDescription As String = String.Empty
        Dim strErrData As Object = Nothing
        Dim strError As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strUncPath As String = String.Empty
        Dim LngRetStatus As Boolean = False
        Dim objshares As ShareDomainWrapper
        Dim strItemPath As String

        Try

            If dctUserAccounts.Count > 0 Then
                _evalLimitWarned = False
                For Each objshares In dctUserAccounts

                    strItemPath = objshares.SharePath

                    ' Reset for every entry, so once the evaluation limit is reached each further
                    ' new entry shows the limit message; a profile with seven new paths on an
                    ' empty list adds five and shows the message for the sixth and seventh.
                    _evalLimitWarned = False

                    If Strings.Right(strItemPath, 1) = "\" Then
                        strItemPath = Mid$(strItemPath, 1, Len(strItemPath) - 1)
                    End If

                    ' Check for the existence of the unc path
                    If Not DomainTreeHelpers.IsValidUNCPath(strItemPath) Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "NTFS Security Manager")
                        SelectionComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    Else

                        ' Check if the unc path already exists

                        If DomainTreeHelpers.ListItemPresent(objListView, strItemPath) = True Then
                            ' Unlike the typed path, a duplicate here is not reported; the loop
                            ' simply moves to the next entry.
                            Continue For
                        End If

                    End If

                    ' Added to handle unc paths of type \\computeripaddress\sharename
                    If Not GB_FullVersion Then

                        If mGlob.GetComputerNameFromUncPath(strItemPath, strComputername) Then

                            LngRetStatus = mGlob.GetComputerDomainName(strComputername, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strShareName, strErrData)
                            If LngRetStatus = True Then
                                If mGlob.ISEmpty(strDomain) = True Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    SelectionComboBox.Text = "--Select a Profile--"
                                    Exit Sub
                                End If
                            Else
                                strError = "An unknown error occurred."
                                If Not IsNothing(strErrData) Then
                                    strError = strErrData(1)
                                    strErrData = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf _
                                       & "The following error occurred while connecting to " & Trim(strComputername) & ":" _
                                       & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                SelectionComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        End If

                    End If

                    ' If it is of the form \\computername\sharename
                    ' then determine the domain to which the computer belongs
                    If mGlob.GetComputerNameFromUncPath(strItemPath, strComputername) Then

                        LngRetStatus = mGlob.GetComputerDomainName(strComputername, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strShareName, strErrData)
                        If LngRetStatus = True Then
                            If mGlob.ISEmpty(strDomain) = True Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                SelectionComboBox.Text = "--Select a Profile--"
                                Exit Sub
                            End If
                        Else
                            strError = "An unknown error occurred."
                            If Not IsNothing(strErrData) Then
                                strError = strErrData(1)
                                strErrData = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf _
                                   & "The following error occurred while connecting to " & Trim(strComputername) & ":" _
                                   & vbCrLf & strError, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            SelectionComboBox.Text = "--Select a Profile--"
                            Exit Sub
                        End If
                    End If

                    ' Add the share to the collection only if the object specified by UNC Path exists.


                    If SharedFolders Is Nothing Then
                        ' AddShareToList adds to this collection, so it is created here if it does
                        ' not exist yet.
                        SharedFolders = New Collection
                    End If

                    If System.IO.Directory.Exists(strItemPath) = False And System.IO.File.Exists(strItemPath) = False Then
                        Continue For
                    Else
                        ' The domain stored is the one saved with the profile entry, not the
                        ' strDomain just resolved for the computer.
                        AddShareToList(objListView, strItemPath, SharedFolders, objshares.DomainName)
                    End If

                Next

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "AddSharesFromProfile")
        End Try

    End Sub

#End Region

#Region " AddShareToList "
    ''' <summary>
    ''' This sub is used to add the item to the list
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="strItemPath"></param>
    ''' <remarks></remarks>
    Private Sub AddShareToList(ByRef objListView As ListView, ByRef strItemPath As String, ByRef gdctSharedFolders As Collection, ByVal strDomainName As String)

        ' Every runtime error in this method is ignored and execution continues at the next
        ' statement.
        On Error Resume Next
        'Added below condition to restrict the share to 5 in evaluation mode
        If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
            ' Read again on every call from mGlob.gVssEvalType, so the five-item cap follows the
            ' current evaluation state.
            _isEvaluationMode = True
        Else
            _isEvaluationMode = False
        End If

        If Not objListView Is Nothing Then
            Err.Clear()

            Dim listViewItemx As ListViewItem

            ' The ListView string indexer returns Nothing when no item has that key; because keys
            ' are lower-cased, "\\SRV\Share" and "\\srv\share" count as the same item.
            listViewItemx = objListView.Items(LCase(strItemPath))
            If listViewItemx Is Nothing Then
                Dim gtmpcls As SharedFolderOptions
                If _isEvaluationMode = False Then

                    ' In this Items.Add overload the arguments are key, text and image key, so the
                    ' original casing is shown and the domain goes in as the image key; the
                    ' visible domain column is added separately below.
                    listViewItemx = objListView.Items.Add(LCase(strItemPath), strItemPath, strDomainName)
                    Err.Clear()
                    gtmpcls = New SharedFolderOptions

                    gtmpcls.SharedFolderName = strItemPath
                    Dim blnIncludeSubFolders As Boolean = gtmpcls.IncludeSubFolders
                    Dim ShtSubFolderLevel As Short = gtmpcls.SubFolderLevel

                    ' The options object uses the same lower-cased key as the list item, so the
                    ' list and the SharedFolders collection can be matched by path.
                    gdctSharedFolders.Add(gtmpcls, LCase(strItemPath))
                    gtmpcls = Nothing

                    ' Inserting at index 1 puts the domain directly after the path text, the
                    ' column ValidateSharesStep compares.
                    listViewItemx.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, strDomainName))

                Else
                    ' Items are added while fewer than five are listed, so the fifth is accepted
                    ' and the sixth is refused.
                    If objListView.Items.Count < 5 Then

                        listViewItemx = objListView.Items.Add(LCase(strItemPath), strItemPath, strDomainName)

                        Err.Clear()
                        gtmpcls = New SharedFolderOptions
                        gtmpcls.SharedFolderName = strItemPath
                        Dim blnIncludeSubFolders As Boolean = gtmpcls.IncludeSubFolders
                        Dim ShtSubFolderLevel As Short = gtmpcls.SubFolderLevel

                        gdctSharedFolders.Add(gtmpcls, LCase(strItemPath))
                        gtmpcls = Nothing

                        If listViewItemx.SubItems.Count > 1 Then
                            listViewItemx.SubItems(0).Text = strDomainName
                        Else
                            listViewItemx.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, strDomainName))

                        End If
                    Else
                        ' _evalLimitWarned is reset by each entry route, so the message appears at
                        ' most once until the next reset.
                        If _evalLimitWarned = False Then
                            _evalLimitWarned = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                        End If

                        Exit Sub
                    End If
                End If

            End If
        End If

    End Sub
#End Region

#Region "OnLoad"

    ''' <summary>
    ''' Fills the profile combo before the base OnLoad raises the Load event, so InitializeReport
    ''' runs with the profiles already loaded.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Load the saved share profiles
        DomainTreeHelpers.LoadSavedShareProfiles(SelectionComboBox)
        MyBase.OnLoad(e)
    End Sub

#End Region

#Region " Form Load Event "

    ''' <summary>
    ''' Event Triggered at the the load of the screen 
    ''' </summary>
    ''' <param name="sender">Reference to the sender of the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>
    Private Sub InitializeReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs on Load: checks that the required tables exist for the configured database type,
        ' sets the report key, builds a temporary report name, and then either reloads a saved
        ' search or selects the first report type.
        Dim strMsg As String = String.Empty

        Try

            ' Only the MDB and SQL back ends are handled; any other setting skips the table checks
            ' without an error.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' Checking the Enumerator DB for appropriate tables, Its denoting which tables we want

                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")

                StartupHelpers.GObj_DataHandler.CheckDb("ViewReport")

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")

                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("ViewReport")

            End If

            ' Setting the report key id
            _permissionInfo.ReportKey = mGlob.REPORT_ID

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                ' Checking the Permission Manager DB for appropriate tables, Its denoting which tables we want

                StartupHelpers.GObj_DataHandler.CheckDb("Permission Manager")

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Permission Manager")

            End If


            ' Builds a name from the current date and time with the colons of the time swapped for
            ' dots; ProcessSpecicUserShareInput uses this name to look up host names while the
            ' search is unsaved.
            TempReportName = (Microsoft.VisualBasic.Compatibility.VB6.Support.Format(Today(), "yyyy-mm-dd") & " " & Replace(CStr(TimeOfDay()), ":", "."))

            If IsSearchLoaded = True Then
                ' Loading saved search information.
                LoadExistingSearch(SearchReportName)
            Else
                ' With an empty type list, Items.Item(0) throws and the Catch below logs it.
                TypeComboBox.SelectedItem = TypeComboBox.Items.Item(0)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "Load ApplyCAPWizard")
        End Try
    End Sub

#End Region

#Region " Selecting share/s from saved search "

    ''' <summary>
    ''' Shows the share selection dialog and, on OK, copies the chosen shares from its tree into the
    ''' list, then runs extra processing unless IsInputFromProgram is set. Runtime errors anywhere
    ''' in this method, including those passed up from the methods it calls, are ignored.
    ''' </summary>
    Private Sub SelectSharesFromEnterprise(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepTwoButton.Click
        On Error Resume Next

        Dim blnRemoveAllItems As Boolean
        Dim objresult As DialogResult
        objresult = New DialogResult


        mGlob.IsInputAlreadyGiven = True
        _evalLimitWarned = False


        ' These settings are the input the selection dialog reads through gobjReportInfo; the
        ' report name is set to the report key itself.
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        ' Keys in this list get object type 1 and every other key gets 2.
        If _permissionInfo.ReportKey = "Report213" Or _permissionInfo.ReportKey = "Report222" Or _permissionInfo.ReportKey = "Report211" Or _permissionInfo.ReportKey = "Report213" Or _permissionInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If

        ' My.Forms default instance: assigning Nothing below disposes it, so each click opens a
        ' freshly created dialog.
        My.Forms.ShareSelectionForm.gobjReportInfo = _searchInfo
        objresult = My.Forms.ShareSelectionForm.ShowDialog

        If objresult = Windows.Forms.DialogResult.Cancel Then
            My.Forms.ShareSelectionForm = Nothing
            Exit Sub
        Else

            blnRemoveAllItems = False

            ' blnRemoveAllItems is True only when no shares have been collected yet.
            If SharedFolders.Count = 0 Then
                blnRemoveAllItems = True
            Else
                blnRemoveAllItems = False
            End If

            CollectSelectedShares(My.Forms.ShareSelectionForm.tvwEnterprise, False, blnRemoveAllItems)
            My.Forms.ShareSelectionForm = Nothing

            If Not IsInputFromProgram Then
                ' These report keys go through ProcessSpecicUserShareInput and all others through
                ' ProcessServerShareInput.
                If _permissionInfo.ReportKey = "Report222" Or _permissionInfo.ReportKey = "Report223" Or _permissionInfo.ReportKey = "Report224" Or _permissionInfo.ReportKey = "Report225" Then
                    ProcessSpecicUserShareInput()
                Else
                    ProcessServerShareInput()
                End If
            End If

            StepFourButton.Enabled = (Me.ItemListView.Items.Count > 0)

        End If

    End Sub

    ''' <summary>
    ''' Only when the report number after "Report" is above 220 does it load the host names for the
    ''' current search, temporary or saved, and process the host list if AnyReportMissing reports a
    ''' missing shares enumeration report. For example "Report223" gives 223 and runs, while
    ''' "Report211" gives 211 and does nothing beyond creating the collection.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        Dim shtDefaultReportNo As Short
        Dim dctServers As List(Of String)
        Dim strReportName As String
        Dim strDbName As String

        ' If the collection is nothing.
        If SharedFolders Is Nothing Then
            SharedFolders = New Collection
        End If

        ' CShort raises an error if the key is not "Report" plus a number; this method has no
        ' handler, so the error goes to the caller.
        shtDefaultReportNo = CShort(Replace(mGlob.REPORT_ID, "Report", ""))
        ' Process input in case of General contents report.
        If shtDefaultReportNo > 220 Then

            dctServers = New List(Of String)

            ' Get server list.
            If IsSearchLoaded = False Then
                LoadHostNames(TempReportName, dctServers)
            Else
                LoadHostNames(SearchReportName, dctServers)
            End If

            Cursor.Current = Cursors.WaitCursor

            strReportName = "Reports-Enumeration-Shares"
            ' IIf always evaluates both arguments, so DbName and SingleSQLDbName are both called
            ' and only the result for the current database type is kept.
            strDbName = IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))


            If AnyReportMissing(dctServers, strReportName, strDbName, StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then
                ProcessHostList(dctServers)
            End If
            ' The default cursor is restored only when the steps above finish without an error.
            Cursor.Current = Cursors.Default

        End If   ' Ends processing for entries
    End Sub


#End Region

End Class
End Namespace
