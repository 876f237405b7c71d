' A dialog that lists the scan profiles saved by a caller-supplied ScanProfile object and lets the
' user create, edit, delete, preview or apply one. The caller sets ProfileObject, DialogStyle,
' AppPath, ErrorLogFileName and Flags before showing it: Load picks the button captions from
' DialogStyle, and the first Activated event fills the list through LoadProfiles. New and Edit
' open ScanProfileForm and Preview opens ScanProfilePreviewForm, all sharing the same ScanProfile
' object, whose DialogResult, IsDirty and profile name carry results back. When the list is empty,
' a placeholder line is inserted and mbNoProfiles records it so it can be removed before a real
' name is added. An About button expands or collapses the form through a timer.
#Region "Imports Statements"

Imports NTFSManagerDomainScanner
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32

#End Region

Namespace ShareSelection
Friend Class ScanProfileManagerForm
    Inherits System.Windows.Forms.Form

#Region "Member variables"

    Private Const csApplyCaption As String = "&Apply"
    Private Const csCancelCaption As String = "&Cancel"
    Private Const csOKCaption As String = "&OK"
    Private Const csCloseCaption As String = "&Close"
    ''' <summary>
    ''' Holds the name last passed to the preview dialog and is exposed through ProfileName.
    ''' </summary>
    Private sProfileName As String
    Private Const csFormName As String = "frmScanProfileMgr"
    Private Const csManageBanner As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use." & vbCrLf & vbCrLf & "This window lists available profiles. Click New to create a new profile. Click Edit to modify selected profile. Click Delete to delete a profile. Click Preview to view the contents of a profile."
    Private Const csApplyBanner As String = "This window lists available profiles. Select a Scan Profile, and then click Apply button to apply the selected profile. "
    Private Const csAboutText As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use while generating reports (useful for repeatedly scanning and reporting on different subsets of computers)." & vbCrLf & vbCrLf & "You can create Scan Profiles in one of the following ways:" & vbCrLf & _
                                       "* Selecting specific computers in the network" & vbCrLf & "* Selecting specific Windows versions" & vbCrLf & _
                                       "* Importing list of computers from a text file" & vbCrLf & "* Importing list of IP addresses from a text file" & vbCrLf & vbCrLf
    ''' <summary>
    ''' Shared with every child dialog and with the caller. It must be assigned through
    ''' ProfileObject before the form is shown, because Cancel, Apply, New, Edit, Delete and
    ''' LoadProfiles all use it without a null check.
    ''' </summary>
    Private oScanProfileObject As ScanProfile
    Private msErrorLogFileName As String
    Private mAppPath As String
    ''' <summary>
    ''' Limits profile loading to the first Activated event; Load resets it to False.
    ''' </summary>
    Private mbLoaded As Boolean
    Private mDialogStyle As ScanProfile.ScanProfileDialogStyleEnum
    ''' <summary>
    ''' Not read here; it is only handed on unchanged to ScanProfileForm.
    ''' </summary>
    Private miFlags As Integer
    ''' <summary>
    ''' True while index 0 of lstProfiles holds the placeholder text instead of a profile name.
    ''' </summary>
    Private mbNoProfiles As Boolean
    ''' <summary>
    ''' Direction for tmrExpand: True grows the form and False shrinks it.
    ''' </summary>
    Private mbExpand As Boolean

#End Region

    Public Property Flags() As Integer
        Get
            Flags = miFlags
        End Get
        Set(ByVal Value As Integer)
            miFlags = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load, so it must be set before the form is shown; values outside the three
    ''' handled styles fall back to Apply/Cancel captions.
    ''' </summary>
    Public Property DialogStyle() As ScanProfile.ScanProfileDialogStyleEnum
        Get
            DialogStyle = mDialogStyle
        End Get
        Set(ByVal Value As ScanProfile.ScanProfileDialogStyleEnum)
            mDialogStyle = Value
        End Set
    End Property

    Public Property ProfileObject() As ScanProfile
        Get
            ProfileObject = oScanProfileObject
        End Get
        Set(ByVal Value As ScanProfile)
            oScanProfileObject = Value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            ProfileName = sProfileName
        End Get
        Set(ByVal Value As String)
            sProfileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = mAppPath
        End Get
        Set(ByVal Value As String)
            mAppPath = Value
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get
            ErrorLogFileName = msErrorLogFileName
        End Get
        Set(ByVal Value As String)
            msErrorLogFileName = Value
        End Set
    End Property

#Region "Apply profile object"

    ''' <summary>
    ''' Applies the selected profile to the shared ScanProfile and closes the form, but only when a
    ''' non-empty name was selected.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click

        Dim proceedFlag As Boolean
        On Error GoTo ErrorHandler
        Dim sProfiles As String
        Dim processAllSubFolders As Boolean
        Dim bReturn As Boolean
        proceedFlag = False

        If lstProfiles.SelectedIndex >= 0 Then
            sProfiles = VB6.Support.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
            ' Item data -1 means "do not process all subfolders", and any other value means
            ' process them. For example, a row loaded by LoadProfiles carries data 0, so
            ' processAllSubFolders becomes True.
            If VB6.Support.GetItemData(lstProfiles, lstProfiles.SelectedIndex) <> -1 Then
                processAllSubFolders = True
            Else
                processAllSubFolders = False
            End If

            Dim oType As ScanProfile.ScanProfileTypeEnum
            Dim iFolderAccessFlag As Integer
            oType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown

            ' For an empty name, proceedFlag stays False and the form remains open.
            If Not NTFSManagerCommon.mGlob.ISEmpty(sProfiles) Then
                Me.oScanProfileObject.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply

                ' GetProfileType fills oType by reference; if it returns False, no state is set,
                ' yet the form still closes because proceedFlag is set below.
                bReturn = Me.oScanProfileObject.GetProfileType(sProfiles, oType)
                If bReturn Then
                    ' Only OS-filter profiles have a version mask; for every other type,
                    ' iFolderAccessFlag keeps its default of 0.
                    If oType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or oType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                        Me.oScanProfileObject.GetOSVersionMask(sProfiles, iFolderAccessFlag)
                    End If
                    Me.oScanProfileObject.SetProfileState(sProfiles, oType, processAllSubFolders, iFolderAccessFlag)
                End If
                proceedFlag = True
            End If
        End If
' The error handler resumes here with proceedFlag normally still False, so a failure logs the
' error and leaves the dialog open.
CleanUp:
        If proceedFlag Then
            Me.Close()
        End If
        Exit Sub
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(msErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(msErrorLogFileName, Err.Number, Err.Description, csFormName, "cmdApply_Click", Nothing)
        End If
        Resume CleanUp
    End Sub
#End Region

#Region "Cancel Button"
    Private Sub cmdCancel_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Records Cancel on the shared object so the caller can tell this close apart from Apply.
        oScanProfileObject.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel
        Me.Close()
    End Sub
#End Region

#Region "Delete Profile object"

    Private Sub cmdDelete_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click

        Dim iItemIndex As Short
        On Error GoTo ErrorHandler
        Dim bReturn As Boolean
        If lstProfiles.Items.Count <= 0 Then
            GoTo CleanUp
        End If
        If lstProfiles.SelectedIndex = -1 Then
            GoTo CleanUp
        End If
        Dim sProfiles As String
        sProfiles = VB6.Support.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
        ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
        If MsgBox("Do you want to delete profile " & NTFSManagerCommon.mGlob.Quotes(sProfiles) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Scan Profile (Computers)") = MsgBoxResult.Yes Then
            ' The row is removed from the list only when DeleteProfile reports success.
            bReturn = Me.oScanProfileObject.DeleteProfile(sProfiles)
            If bReturn Then
                iItemIndex = lstProfiles.SelectedIndex
                lstProfiles.Items.RemoveAt(iItemIndex)
            End If
            If lstProfiles.Items.Count = 0 Then
                EnableDisableButtons(False)
            Else
                EnableDisableButtons(True)
                ' Keeps the selection at the same position, stepping back when the last row was
                ' removed. For example, deleting index 2 of three rows leaves two rows and selects
                ' index 1.
                If iItemIndex = lstProfiles.Items.Count Then
                    iItemIndex = iItemIndex - 1
                End If
                lstProfiles.SelectedIndex = iItemIndex
            End If
        End If
' Reached by the early exits as well as after a delete; an empty list gets the placeholder so the
' list box is never blank. The error handler does not resume here.
CleanUp:
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
            mbNoProfiles = True
        End If
        Exit Sub
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(msErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(msErrorLogFileName, Err.Number, Err.Description, csFormName, "cmdDelete_Click", Nothing)
        End If
    End Sub

#End Region

#Region "Edit Profile object"

    Private Sub cmdEdit_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        On Error GoTo ErrorHandler
        Dim sProfiles As String
        If lstProfiles.Items.Count <= 0 Then
            GoTo CleanUp
        End If
        If lstProfiles.SelectedIndex = -1 Then
            GoTo CleanUp
        End If

        sProfiles = lstProfiles.SelectedItem.ToString()

        ' Declared as Object, so the members set below are resolved late at run time.
        Dim dialogFrm As Object
        dialogFrm = New ScanProfileForm()
        With dialogFrm
            .creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting
            .AppPath = AppPath
            .ProfileName = sProfiles
            .ErrorLogFileName = ErrorLogFileName
            .Flags = Flags
            .ProfileObject = ProfileObject

            .ShowDialog()
            .Dispose()
        End With

        dialogFrm = Nothing

        ' Stores whether the edit changed the profile in the row's item data, which cmdApply_Click
        ' later reads: any value other than -1 turns on processAllSubFolders.
        If oScanProfileObject.IsDirty = True Then
            VB6.Support.SetItemData(lstProfiles, lstProfiles.SelectedIndex, FLAG_PROFILE_CHANGED)
        Else
            VB6.Support.SetItemData(lstProfiles, lstProfiles.SelectedIndex, FLAG_PROFILE_UNCHANGED)
        End If
CleanUp:
        Exit Sub
ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(msErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(msErrorLogFileName, Err.Number, Err.Description, csFormName, "cmdEdit_Click", Nothing)
        End If
    End Sub

#End Region

#Region "New Profile object"

    Private Sub cmdNew_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        Dim dialogFrm As ScanProfileForm = Nothing
        Dim ipos As Integer
        Dim sProfile As String = ""

        dialogFrm = New ScanProfileForm()

        With dialogFrm
            .AppPath = AppPath
            .creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew
            .ErrorLogFileName = msErrorLogFileName
            .ProfileObject = ProfileObject
            .Flags = Flags

            .ShowDialog()
            .Dispose()
        End With

        dialogFrm = Nothing

        Me.Refresh()

        ' The list changes only when the child dialog ended with Apply; any other result leaves it
        ' untouched.
        If oScanProfileObject.DialogResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply Then
            If oScanProfileObject.TryGetProfileName(sProfile) Then
                ' The placeholder is removed first so it never sits beside real profile names.
                If mbNoProfiles Then
                    lstProfiles.Items.RemoveAt(0)
                    mbNoProfiles = False
                End If
                ' Added as a plain string, unlike the ListBoxItem rows that LoadProfiles adds with
                ' item data 0.
                ipos = lstProfiles.Items.Add(sProfile)
            End If

            If lstProfiles.Items.Count > 0 Then
                EnableDisableButtons(True)
                lstProfiles.SelectedIndex = ipos
            Else
                EnableDisableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                mbNoProfiles = True
            End If
        End If
    End Sub

#End Region

#Region "Preview Profile"

    Private Sub cmdPreview_Click(ByVal cmdObject As Object, ByVal eventArgs As System.EventArgs) Handles cmdPreview.Click

        ' The Preview button is enabled only when the list holds profiles, so a selected item is
        ' expected here.
        sProfileName = lstProfiles.SelectedItem.ToString()
        Dim dialogFrm As ScanProfilePreviewForm = New ScanProfilePreviewForm()
        With dialogFrm
            .ProfileObject = ProfileObject
            .ProfileName = sProfileName
            .AppPath = AppPath
            .ErrorLogFileName = ErrorLogFileName
            .ShowDialog()
        End With
        dialogFrm = Nothing
    End Sub

#End Region

#Region "Form_Activated"

    ''' <summary>
    ''' Profiles are loaded on first activation rather than in Load, after the caller has set
    ''' ProfileObject. mbLoaded stops later activations from reloading the list and losing the
    ''' selection and item data.
    ''' </summary>
    Private Sub frmScanProfilesMgr_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        If Not mbLoaded Then
            mbLoaded = True
            Dim bReturn As Boolean
            ' The return value is not used; the resulting item count alone decides between
            ' selecting the first profile and showing the placeholder.
            bReturn = Me.LoadProfiles()
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
                EnableDisableButtons(True)
            Else
                EnableDisableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                mbNoProfiles = True
            End If
        End If
    End Sub

#End Region

#Region "Form Load"

    Private Sub frmScanProfilesMgr_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.Text = "Scan Profiles Manager (Computers)"
        cmdApply.Visible = True
        cmdCancel.Visible = True
        ' 370 is the collapsed height, and the down image on cmdAbout marks that collapsed state
        ' for cmdAbout_Click.
        Me.Height = 370
        cmdAbout.Image = pbDown.Image

        Select Case mDialogStyle
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel
                cmdApply.Text = csApplyCaption
                cmdCancel.Text = csCancelCaption
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleOKCancel
                cmdApply.Text = csOKCaption
                cmdCancel.Text = csCancelCaption
            Case ScanProfile.ScanProfileDialogStyleEnum.spDialogStyleClose
                cmdCancel.Text = csCloseCaption
                ' The Close style hides Apply, leaving a single button that cancels.
                cmdApply.Visible = False
            Case Else
                cmdApply.Text = csApplyCaption
                cmdCancel.Text = csCancelCaption
        End Select
        mbLoaded = False

        lblBanner.Text = csManageBanner
    End Sub

#End Region

    ''' <summary>
    ''' Refills lstProfiles from GetSavedProfiles, adding each name as a ListBoxItem with item data
    ''' 0. It returns True whenever GetSavedProfiles succeeds, even if no names come back, and False
    ''' on failure or error.
    ''' </summary>
    Private Function LoadProfiles() As Boolean
        Dim sProfiles As Object
        Dim iIndex As Integer
        Dim bReturn As Boolean
        On Error GoTo ErrorHandler
        sProfiles = Nothing
        bReturn = False

        ' Clearing also removes any placeholder row.
        lstProfiles.Items.Clear()

        If Me.oScanProfileObject.GetSavedProfiles(sProfiles) = True Then

            If Not IsNothing(sProfiles) Then

                If mbNoProfiles Then
                    lstProfiles.Items.RemoveAt(0)
                    mbNoProfiles = False
                End If

                ' sProfiles is late-bound, so UBound and indexing work on whatever array
                ' GetSavedProfiles returned.
                For iIndex = 0 To UBound(sProfiles)
                    lstProfiles.Items.Add(New VB6.ListBoxItem(CStr(sProfiles(iIndex)), 0))
                Next iIndex
            End If
            bReturn = True
        End If

CleanExit:
        LoadProfiles = bReturn
        On Error GoTo 0
        If Not IsNothing(sProfiles) Then
            sProfiles = Nothing
        End If
        Exit Function

ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(msErrorLogFileName) Then
            ScanUtilities.WriteToLogFile(msErrorLogFileName, Err.Number, Err.Description, csFormName, "LoadProfiles", Nothing)
        End If

        bReturn = False
        Resume CleanExit
    End Function

    ''' <summary>
    ''' Toggles every button that needs a selected profile; New stays enabled so a first profile can
    ''' always be created. The return value is always Nothing and is ignored by callers.
    ''' </summary>
    Private Function EnableDisableButtons(ByVal bEnabled As Boolean) As Object
        cmdEdit.Enabled = bEnabled
        cmdDelete.Enabled = bEnabled
        cmdPreview.Enabled = bEnabled
        cmdApply.Enabled = bEnabled
        Return Nothing
    End Function

    Private Sub lblOPenHelpFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblOPenHelpFile.LinkClicked
        ' Opens one topic of the compiled help file in the application folder through the Windows
        ' HTML Help viewer.
        Process.Start("hh.exe", Application.StartupPath & "\NTFS Security Manager.chm::/how-do-i-use-ntfs-security-manager/scan-profiles/about-scan-profiles.htm")
    End Sub

    Private Sub cmdAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbout.Click
        ' The current image tells whether the panel is collapsed; the timer then animates toward
        ' the other state, and the image is swapped for the next click.
        If cmdAbout.Image Is pbDown.Image Then
            mbExpand = True
            tmrExpand.Start()
            cmdAbout.Image = pbUP.Image
        Else
            mbExpand = False
            tmrExpand.Start()
            cmdAbout.Image = pbDown.Image
        End If
    End Sub

    ''' <summary>
    ''' Each tick changes the height by 10 pixels. Growing from 370 takes 16 ticks to reach 530;
    ''' shrinking from 530 steps down to 370, which is not above 375, so the timer stops and snaps
    ''' the height to 372.
    ''' </summary>
    Private Sub tmrExpand_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrExpand.Tick

        If mbExpand Then
            If Me.Height < 530 Then
                Me.Height = Me.Height + 10
            Else
                tmrExpand.Stop()
                Me.Height = 530

            End If
        Else
            If Me.Height > 375 Then
                Me.Height = Me.Height - 10
            Else
                tmrExpand.Stop()
                Me.Height = 372
            End If
        End If
    End Sub

End Class
End Namespace
