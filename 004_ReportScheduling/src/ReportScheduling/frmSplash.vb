Imports System.Windows.Forms

Namespace ReportScheduling
Partial Friend Class frmSplash
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        ' This shared property applies to the whole process, so once this form is built, no
        ' control anywhere raises an error when used from a thread other than its owner.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmSplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strMessage As String = ""
        lblProductName.Text = "NTFS Security Manager"
        lblProductName.Text = "NTFS Security Manager" & vbCrLf & "Version: 2.2"
        lblCopyright.Text = "Copyright © 2012-2013 Northwind Labs. All Rights Reserved." & vbCrLf & _
        "Email: support@northwindlabs.example   Web: www.northwindlabs.example"
        ' Each license kind gets its own layout; any kind not listed here leaves the message empty
        ' and the label blank.
        Select Case NTFSManagerCommon.mGlob.gVssEvalType
            Case NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeFull
                ' A full license shows text only when a display name is set; otherwise the empty
                ' default stays.
                If mGlob.ISEmpty(NTFSManagerCommon.mGlob.gstrLicenseDisplayName) = False Then
                    strMessage = NTFSManagerCommon.mGlob.gstrLicenseDescription & vbCrLf & "(" & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & ")"
                End If
            Case NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeCorporate, NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeConsulting
                strMessage = "This product is licensed to: " & vbCrLf & NTFSManagerCommon.mGlob.gstrCustomerName & vbCrLf & "(" & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & ")" & vbCrLf & NTFSManagerCommon.mGlob.gstrLicenseDescription
            Case NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeFullFeature
                strMessage = NTFSManagerCommon.mGlob.gstrLicenseDescription & vbCrLf & "This NFR version is licensed to: " & vbCrLf & NTFSManagerCommon.mGlob.gstrCustomerName & vbCrLf & "(" & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & ")"
            Case NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval
                strMessage = NTFSManagerCommon.mGlob.gstrLicenseDescription & vbCrLf & "(" & NTFSManagerCommon.mGlob.gstrLicenseDisplayName & ")"
        End Select
        ' The label shows whatever the Select built, with vbCrLf giving the line breaks.
        lblLicenseInfo.Text = strMessage
    End Sub

    Private Sub Command1_Click()
        Me.Close()
    End Sub

    Private Sub frSplash_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles frSplash.Enter

    End Sub

End Class
End Namespace
