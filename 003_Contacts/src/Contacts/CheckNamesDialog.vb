' Lets the user resolve an address that a directory search matched to several entries or to none.
' The caller sets ToAddressName and SearchResultCollection before showing the form. Load writes
' the "found more than one" text, and the first Activated event fills the tree with one node per
' result, or switches to the "no suggestions" state when the collection is empty. OK stores the
' chosen option in UserDisplayName and ISDeleteThisList, which the caller reads once the dialog
' closes with DialogResult.OK.
Imports System.DirectoryServices

Namespace Contacts
Friend Partial Class CheckNamesDialog

    Private freshName As String
    Private ISDeleteThisListValue As Boolean = False
    Private ResultCollection As SearchResultCollection
    Private ToAddressNameValue As String
    ''' <summary>
    ''' Set on the first activation so the tree is filled once, because Activated fires again
    ''' whenever the form regains focus, such as after the Properties dialog closes.
    ''' </summary>
    Private FreshFormFlagValue As Boolean
    Private FModuleName As String = "CheckNamesDialog"

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public WriteOnly Property ToAddressName() As String
        Set(ByVal value As String)
            ToAddressNameValue = value
        End Set
    End Property


    Public Property UserDisplayName() As String
        Get
            UserDisplayName = freshName
        End Get
        Set(ByVal Value As String)
            freshName = Value
        End Set
    End Property
    Public Property ISDeleteThisList() As Boolean
        Get
            ISDeleteThisList = ISDeleteThisListValue
        End Get
        Set(ByVal Value As Boolean)
            ISDeleteThisListValue = Value
        End Set
    End Property
    Public WriteOnly Property SearchResultCollection() As SearchResultCollection
        Set(ByVal Value As SearchResultCollection)
            ResultCollection = Value
        End Set
    End Property
    Private Sub Cancel_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    Private Sub CheckNamesDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim Result As SearchResult = Nothing
        Dim sName As String
        Dim nodX As TreeNode

        If FreshFormFlagValue = True Then
            Exit Sub
        End If
        FreshFormFlagValue = True
        ' A count of exactly one matches neither branch, so the tree stays empty and the
        ' description keeps the text set in Load.
        If ResultCollection.Count > 1 Then
            For Each Result In ResultCollection
                ' Only the first value of cn and mail is used, and each result is expected to
                ' carry both; a cn of "Ann Lee" shows as "Ann Lee[" followed by the mail value and
                ' "]".
                sName = Result.Properties("cn")(0).ToString() + "[" + Result.Properties("mail")(0).ToString + "]"
                Dim ObjectType As String
                ' The entry is opened only to read its schema class and is disposed right away.
                ' Anything other than user or group is shown as Contact.
                Using Entry As DirectoryEntry = Result.GetDirectoryEntry()
                    If Entry.SchemaClassName.ToLower = "user" Then
                        ObjectType = "User"
                    ElseIf Entry.SchemaClassName.ToLower = "group" Then
                        ObjectType = "Group"
                    Else
                        ObjectType = "Contact"
                    End If
                End Using
                ' The node key is the cn value, which OK and Properties read back through
                ' SelectedNode.Name. ObjectType is both the normal and the selected image key in
                ' the Icons list.
                nodX = Me.UserTree.Nodes.Add(Result.Properties("cn")(0).ToString(), sName, ObjectType, ObjectType)
                nodX.Tag = Result.Properties("mail")(0).ToString

            Next

            Me.ChangeToOption.Checked = True
        ElseIf ResultCollection.Count = 0 Then
            InitData()
        End If
    End Sub
    ''' <summary>
    ''' Shows a placeholder node, disables the tree so the placeholder cannot be picked, preselects
    ''' Delete and replaces the description written in Load.
    ''' </summary>
    Private Sub InitData()
        Me.UserTree.Nodes.Clear()
        Me.UserTree.Nodes.Add("(No suggestions)")
        Me.DeleteOption.Checked = True
        Me.UserTree.Enabled = False
        Me.PropertiesButton.Enabled = False
        Me.DescriptionLabel.Text = DirectoryServiceHelper.gProductLongName + " does not recognize " + Chr(34) + ToAddressNameValue + Chr(34)
    End Sub

    Private Sub CheckNamesDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared here so the next Activated event builds the tree.
        FreshFormFlagValue = False
        Me.UserTree.ImageList = Me.Icons
        Me.DescriptionLabel.Text = DirectoryServiceHelper.gProductLongName + " found more than one " + Chr(34) + ToAddressNameValue + Chr(34)
    End Sub


    Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click

        Try
            ' Delete returns an empty name with the flag set. Change returns the selected node's
            ' cn, or an empty name with the flag cleared when nothing is selected.
            If Me.DeleteOption.Checked = True Then
                ISDeleteThisListValue = True
                Me.freshName = String.Empty
            Else
                ISDeleteThisListValue = False
                If Me.UserTree.Nodes.Count > 0 And Me.UserTree.SelectedNode IsNot Nothing Then
                    Me.freshName = Me.UserTree.SelectedNode.Name
                Else
                    Me.freshName = String.Empty
                End If
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' On an error the message is logged and the dialog stays open without a result.
            DirectoryServiceHelper.WriteToLogFile(FModuleName, "OK_Button_Click", ex.Message, DirectoryServiceHelper.gErrorLogFileName, 0)

        End Try
    End Sub

    Private Sub PropertiesButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PropertiesButton.Click
        Try
            If Not UserTree.SelectedNode Is Nothing Then

                Dim FrmUserListingDetails As ContactDetailsDialog
                FrmUserListingDetails = New ContactDetailsDialog()

                FrmUserListingDetails.DisplayName = Me.UserTree.SelectedNode.Name
                FrmUserListingDetails.EMail = CStr(Me.UserTree.SelectedNode.Tag)

                FrmUserListingDetails.ShowDialog()
                ' Disposed here because a form shown with ShowDialog is not disposed when it
                ' closes.
                FrmUserListingDetails.Dispose()
                FrmUserListingDetails = Nothing
            End If
        Catch ex As Exception

            DirectoryServiceHelper.WriteToLogFile(FModuleName, "PropertiesButton_Click", ex.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
        End Try
    End Sub

    Private Sub tvwUser_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles UserTree.NodeMouseDoubleClick
        ' A double-click on a node acts the same as pressing OK with that node selected.
        OK_Button_Click(Me.OkButton, New System.EventArgs)
    End Sub
End Class
End Namespace
