Namespace ShareSelection
''' <summary>
''' Shows one of three sample pictures, or the "no sample" label, chosen in Load from the types
''' given through SetInfo and SetDomProfileInfo, so set them before the form is shown.
''' </summary>
Friend Class SampleForm

    '*************************************************************************
    'Module Name
    '   frmSampleScreen.frm
    ' 
    'Abstract
    '   This form contains the Sample Screens available to Scan Policy
    '     ->   Sample Screen - Computer List
    '     ->   Sample Screen - IP Address List
    '     ->   Sample Screen - Domain List    
    '*************************************************************************

    '*************************************************************************
    'Global Variables
    '*************************************************************************
    'Constants to specify the title property of the form
    Const szComputerList As String = "Sample - Computer List"
    Const szIPAddressList As String = "Sample - IP Address List"

    'Declaring variables of type enum to store the enum values
    Dim m_enumProfileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum
    ''' <summary>
    ''' Read only when the scan profile type is spTypeUnknown.
    ''' </summary>
    Dim m_enumDomProfileType As NTFSManagerDomainScanner.DomainProfile.DomainProfileTypeEnum

    '*************************************************************************
    'Procedure Name
    '   SetInfo
    'Input
    '   (i) To store the profile type
    'Output
    '   None
    'This procedure assigns the values to the variable m_enumProfileType
    'depending on the parameter passed
    '*************************************************************************
    Public Sub SetInfo(ByVal profileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum)

        m_enumProfileType = profileType

    End Sub
    '*************************************************************************
    'Procedure Name
    '   SetDomProfileInfo
    'Input
    '   (i) To store the domain profile type
    'Output
    '   None
    'This procedure assigns the values to the variable m_enumDomProfileType 
    'depending on the parameter passed
    '*************************************************************************
    Public Sub SetDomProfileInfo(ByVal profileType As NTFSManagerDomainScanner.DomainProfile.DomainProfileTypeEnum)

        m_enumDomProfileType = profileType

    End Sub
    '*************************************************************************
    'Procedure Name
    '   KeyDown
    'Input
    '   (i) The sender of the event
    '   (ii) Gives the key code and the Shift,Control or Alt key value
    'Output
    '   None
    'This procedure enables us to close the form when esc key is pressed
    '*************************************************************************
    Private Sub SampleForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)

        ' KeyCode carries no modifier bits, so Escape with Shift, Ctrl or Alt also closes the
        ' form.
        If KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If

    End Sub
    '*************************************************************************
    'Procedure Name
    '   Form_Load
    'Input
    '   (i) An event that occurs when a form loads
    'Output
    '   None
    'This procedure sets the Title and the Visibility depending upon the Enum value m_enumProfileType
    '*************************************************************************
    Private Sub SampleForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The "no sample" cases keep this title.
        Me.Text = "Sample"

        'Setting the Visible property to False
        imgComputerList.Visible = False
        ' The domain picture is never hidden here and all controls overlap at (0, 0), so each
        ' branch brings its choice to the front.
        imgIPAddressList.Visible = False
        lblText.Visible = False

        ' Any known scan type takes precedence, so the domain sample is reached only when the scan
        ' type is spTypeUnknown.
        If m_enumProfileType <> NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then  'check IF UNKNOWN_PROFILE TYPE

            Select Case m_enumProfileType
                'If the selected Enum value is spTypeImportedComputerList then sets the title to 
                'szComputerList and sets the visible property of ComputerList image to True
                Case NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
                    Me.Text = szComputerList
                    imgComputerList.Visible = True
                    ' Needed to draw above the domain picture, which is docked at the top and
                    ' stays visible.
                    imgComputerList.BringToFront()
                    'If the selected Enum value is spTypeImportedIPAddressList then sets the title to 
                    'szIPAddressList and sets the visible property of IPAddressList image to True
                Case NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
                    Me.Text = szIPAddressList
                    imgIPAddressList.Visible = True
                    imgIPAddressList.BringToFront()
                Case Else
                    lblText.Visible = True
            End Select
        Else
            ' Title and the Visibility of Imported Domain lists
            'If the selected Enum value is spTypeImportedComputerList then sets the visible property of 
            'Domain image to True
            Select Case m_enumDomProfileType
                ' This is the DomainProfile enum's member, not the ScanProfile member of the same
                ' name.
                Case NTFSManagerDomainScanner.DomainProfile.DomainProfileTypeEnum.spTypeImportedComputerList
                    Me.Text = "Imported domain list"
                    _imgDomainList.Visible = True
                    _imgDomainList.BringToFront()
                Case Else
                    lblText.Visible = True
            End Select
        End If

    End Sub
End Class
End Namespace
