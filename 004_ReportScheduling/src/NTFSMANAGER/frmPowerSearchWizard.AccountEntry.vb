Imports System.ComponentModel
Imports System.ComponentModel.Win32Exception
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports Pelvera.Windows.Application
Imports Microsoft.Win32.SafeHandles
Imports System.Management
Imports Pelvera.DirectoryServices
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region " Control Events "


    Private Sub ValidateAndAddAccount(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim bln As Boolean
        Dim strName As String
        Dim strDisplayName As String = String.Empty


        strName = Trim(_txtAccountFilter.Text)

        If Not String.IsNullOrEmpty(strName) Then
            bln = mGlob.IsValidAccountName(strName)
        End If

        If bln = True Then

            If DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strName) = False Then

                lvwSelectedAccounts.Items.Add(LCase(strName), strName, "")
                _txtAccountFilter.Text = String.Empty

            Else
                MessageBox.Show(mGlob.Quotes(strName) + " already exists in the list.", _
                                "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in domain \account name" & _
                            " format.", "NTFS Security Manager", MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End If

        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        End If

        If _txtAccountFilter.Enabled Then _txtAccountFilter.Focus()
        Call ResetSearchState()
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0

    End Sub

    Private Sub ShowTooltip(ByVal MessageInfo As String, ByRef ControlName As IWin32Window, _
                            Optional ByVal Caption As String = "", _
                            Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        With ToolTipHelp
            .ToolTipTitle = Caption
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(MessageInfo, ControlName, 10000)
        End With

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseDown(e)
        ToolTipHelp.RemoveAll()

    End Sub

    Private Sub OnAccountKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles _txtAccountFilter.KeyDown

        If e.KeyValue = Keys.Enter Then
        End If

    End Sub

    Private Sub HideTooltips(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles _txtAccountFilter.MouseDown

        ToolTipHelp.RemoveAll()

    End Sub
#End Region


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Function             : AddAccountsFromProfile
    ' Purpose              : Add accounts from profile
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))

        Dim liNew As ListViewItem
        Dim lstAttributes As List(Of String)
        Dim strKey As String

        Try
            If dctUserAccounts.Keys.Count > 0 Then

                For Each strKey In dctUserAccounts.Keys
                    lstAttributes = New List(Of String)()
                    Call dctUserAccounts.TryGetValue(strKey, lstAttributes)


                    If Not DomainTreeHelpers.ListItemPresent(objListView, strKey) Then
                        liNew = objListView.Items.Add(strKey, strKey, "")
                        If liNew.SubItems.Count > 1 Then
                            If lstAttributes.Count > 0 Then
                                liNew.SubItems(0).Text = lstAttributes.Item(0).ToString()
                                If lstAttributes.Count >= 2 Then
                                    liNew.SubItems(0).Tag = lstAttributes.Item(1).ToString
                                End If
                            End If


                        Else
                            Dim liSubItem As New ListViewItem.ListViewSubItem


                            If lstAttributes.Count > 0 Then
                                liSubItem.Text = lstAttributes.Item(0).ToString()
                                If lstAttributes.Count >= 2 Then
                                    liSubItem.Tag = lstAttributes.Item(1).ToString
                                End If
                            End If


                            liNew.SubItems.Insert(1, liSubItem)
                        End If


                    End If
                Next
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAccountFromProfile")
        End Try

    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Procedure Name       : PrepareSelectedServersList
    ' Purpose              : Prepare Selected Servers List ForShare Enum
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function PrepareSelectedServersList(ByRef strTaskName As String) As String

        Dim objConn As Object
        Dim objRs As Object
        Dim blnOpen As Boolean
        Dim blnRsOpen As Boolean
        Dim strHostName As String
        Dim strServersList As String = String.Empty
        Dim blnRes As Boolean
        Dim strResName As String = String.Empty

        objConn = Nothing
        objRs = Nothing
        blnOpen = False
        blnRsOpen = False
        strResName = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                blnOpen = mGlob.OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpen = mGlob.OpenDBConnectionEx(objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If


            If blnOpen Then

                'Get All the Found Host Name
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRs = CreateObject("ADODB.Recordset")
                    blnRsOpen = mGlob.OpenRecordSet(objRs, "Select * from [tblHostsListForObjectEnum] where " & _
                                               "[TaskName] = " & mGlob.Quotes(strTaskName), objConn, _
                                               DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    blnRsOpen = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & strResName & "tblHostsListForObjectEnum] where " & _
                                                "[TaskName] = " & mGlob.Quotes(strTaskName))
                End If

                If blnRsOpen Then
                    Do While Not objRs.EOF
                        strHostName = objRs("Host Name").Value
                        If Not InStr(strHostName, "\") = 0 Then
                            strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        End If
                        strServersList = strServersList & mGlob.Quotes("\\" & strHostName) & ","
                        objRs.MoveNext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        blnRes = True
                        mGlob.CloseRecordset(objRs, blnRes)
                    Else
                        mGlob.CloseRecordsetEx(objRs)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objConn)
                Else
                    mGlob.CloseDBConnectionEx(objConn)
                End If
            End If

            If Not Len(strServersList) = 0 Then
                strServersList = "(" & Microsoft.VisualBasic.Left(strServersList, Len(strServersList) - 1) & ")"
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "PrepareSelectedServersListForShareEnum")
        End Try

        Return strServersList

    End Function

    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, _
                    ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, _
                    ByVal strResName As String, _
                    Optional ByVal strTaskName As String = "")

        On Error GoTo SubError

        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnFOpen As Boolean = False
        Dim blnOpen As Boolean = False
        Dim strWhereClause As String
        Dim strSQL As String
        blnHideIdenticalPermissions = False

        If mGlob.ISEmpty(strReportID) = False Or mGlob.ISEmpty(strTaskName) = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                blnFOpen = mGlob.OpenConnection(objConn, strDBFullPath)
                strResName = ""
            Else
                blnFOpen = mGlob.OpenDBConnectionEx(objConn, strDBFullPath)
            End If

            If blnFOpen = True Then

                strWhereClause = Nothing
                strSQL = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "

                If Not mGlob.ISEmpty(strReportID) Then
                    strWhereClause = "WHERE [ReportID] = " & mGlob.Quotes(strReportID)
                End If

                If Not mGlob.ISEmpty(strTaskName) Then
                    If Not mGlob.ISEmpty(strWhereClause) Then
                        strWhereClause = strWhereClause & " AND [TaskName] = " & mGlob.Quotes(strTaskName)
                    Else
                        strWhereClause = " WHERE [TaskName] = " & mGlob.Quotes(strTaskName)
                    End If
                End If

                strSQL = strSQL & strWhereClause

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRs = CreateObject("ADODB.Recordset")

                    blnOpen = mGlob.OpenRecordSet(objRs, strSQL, objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Else
                    blnOpen = mGlob.OpenRecordsetEx(objConn, objRs, strSQL)
                End If

                If blnOpen Then
                    If objRs.EOF = False Then
                        blnHideIdenticalPermissions = IIf(objRs("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(objRs, True)
                    Else
                        mGlob.CloseRecordsetEx(objRs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(objConn)
                Else
                    mGlob.CloseDBConnectionEx(objConn)
                End If


            End If
        End If

CloseHandler:

        If Not objRs Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRs, True)
            Else
                mGlob.CloseRecordsetEx(objRs)
            End If
        End If


        If Not objConn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If
        End If

        Exit Sub

SubError:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume CloseHandler
    End Sub

End Class
End Namespace
