' Shows a modal password prompt for a domain and user name that it displays but never edits. The
' caller passes both names to the constructor and must set IsForestEnum before showing the form,
' because only Load reads that flag to label the first field. OK closes with DialogResult.OK only
' when a password has been typed, and Cancel closes with DialogResult.Cancel. Errors in Load and
' OK are written to the log instead of being raised.
Imports NTFSManagerCommon

Public Class frmPasswordConnect
    Inherits System.Windows.Forms.Form
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmPasswordConnect"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal strDomianName As String, ByVal UserName As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        DomainValueLabel.Text = strDomianName
        UserNameValueLabel.Text = UserName
        txtPassword.Focus()
    End Sub

    Private Sub frmPasswordConnect_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Focus is set again on every activation so the password box has the caret whenever the
        ' dialog comes to the front.
        Me.txtPassword.Focus()
    End Sub

    Private Sub frmPasswordConnect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' When true, the first field is labelled "DC Name:", otherwise "Domain Name:";
            ' changing the flag after Load leaves the label as it was.
            If Me.IsForestEnum Then
                DomainNameLabel.Text = "DC Name:"
            Else
                DomainNameLabel.Text = "Domain Name:"
            End If

            txtPassword.Focus()
        Catch ex As Exception
            ' Err.Number and Err.Description carry the details of the exception caught here.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmPasswordConnect_Load")
        End Try
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
    End Sub

    Public Property IsForestEnum() As Boolean
        Get
            Return m_IsForestEnum
        End Get
        Set(ByVal value As Boolean)
            m_IsForestEnum = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, so the label reads "Domain Name:" unless the caller sets the flag.
    ''' </summary>
    Private m_IsForestEnum As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            ' Only an empty password is rejected; the dialog then stays open with no DialogResult
            ' set.
            If Not String.IsNullOrEmpty(txtPassword.Text) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                mGlob.ShowTip(Me.PasswordTip, "Password cannot be empty.", CType(Me.txtPassword, Control), "Set Password", Windows.Forms.ToolTipIcon.Info)
                mGlob.ShowTip(Me.PasswordTip, "Password cannot be empty.", CType(Me.txtPassword, Control), "Set Password", Windows.Forms.ToolTipIcon.Info)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try


    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
