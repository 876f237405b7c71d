#Region "Application Imports"

Imports System.IO
Imports System.Management
Imports System.Diagnostics.Process
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.ADConnectionManager


#End Region

#Region "Namespace"
Namespace NTFSMANAGER
#End Region

Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    'Collection object of the selected shared folders
    Private SharedFolders As Collection
    'Flag to indicate that the evaluation limit message has been shown
    Private _evalLimitWarned As Boolean
    'Path of the file the shared folders are imported from
    Private _importFilePath As String
    'Flag variable used to evaluation purpose
    Private _isEvaluationMode As Boolean

    'INPUT: It will take the TreeView and  Selected check value;
    'OUTPUT: If Selected value is true it will search the Selected checked items from the treeview
    'NOTES: it will expand the tree node value with checked items but it does not get expand the child items

    '!--------------------------------------------------------------------------------------------------------------
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim IsIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objCustomFolder As ReportScheduling.SharedFolderOptions
        Dim strNodeTag As String = String.Empty
        Dim strSharefolder As String = String.Empty
        Try
            For Each node As TreeNode In trvShareFolder.Nodes
                ' "server" and "scanserver" nodes are never collected or listed, but their
                ' children are still searched.
                If Not node Is Nothing And node.ImageKey = "checked1" And (Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strSharefolder = node.Tag
                    ' Top-level nodes are collected only when the tag is exactly "#SHARE#", while
                    ' the list view and all nested nodes test for the "*$^&@" prefix. A node can
                    ' pass one test and not the other.
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strSharefolder) AndAlso strSharefolder = "#SHARE#" Then
                        objCustomFolder = New ReportScheduling.SharedFolderOptions
                        'Call Add property values in Custom Objects  
                        objCustomFolder.SharedFolderName = node.Text
                        IsIncludeSubFolder = objCustomFolder.IncludeSubFolders
                        intSubFolderLevel = objCustomFolder.SubFolderLevel
                        'adding in search xml node
                        If Not SharedFolders.Contains(LCase(node.Text)) Then
                            SharedFolders.Add(objCustomFolder, LCase(node.Text))
                        End If
                        ' Only the local reference is cleared; the collection keeps the object.
                        objCustomFolder = Nothing
                    End If
                End If

                If node.ImageKey = "checked1" And (Not (node.Tag = "server" Or node.Tag = "scanserver")) Then
                    strNodeTag = node.Tag

                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                            AddFolderToListView(Me.ItemListView, node.Text, node.Parent.Parent.Text)
                        End If
                    End If
                End If
                'search in subnodes
                SearchSharesSubNodes(node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectSelectedShares")
        End Try
    End Sub

    'INPUT: It will take the TreeNode vaule and  Selected check value;
    'OUTPUT: If Selected value is true it will search the Selected checked items from the treeview
    'NOTES: it will expand the tree node value with checked items with its child items
    '!--------------------------------------------------------------------------------------------------------------
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim IsIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objCustomFolder As ReportScheduling.SharedFolderOptions
        Dim strNodeTag As String = String.Empty
        Dim strSharefolder As String = String.Empty
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strSharefolder = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(strSharefolder) AndAlso strSharefolder.StartsWith("*$^&@") Then
                    objCustomFolder = New ReportScheduling.SharedFolderOptions
                    'Call Add property values in Custom Objects  
                    objCustomFolder.SharedFolderName = PresentNode.Text
                    IsIncludeSubFolder = objCustomFolder.IncludeSubFolders
                    intSubFolderLevel = objCustomFolder.SubFolderLevel
                    'adding in search xml node
                    If Not SharedFolders.Contains(LCase(PresentNode.Text)) Then
                        SharedFolders.Add(objCustomFolder, LCase(PresentNode.Text))
                    End If
                    objCustomFolder = Nothing
                End If
            End If
            If PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strNodeTag = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                    AddFolderToListView(Me.ItemListView, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each curNode As TreeNode In PresentNode.Nodes
                    If Not curNode Is Nothing Then
                        strSharefolder = String.Empty
                        strSharefolder = curNode.Tag
                        If blnCollect AndAlso curNode.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(strSharefolder) AndAlso strSharefolder.StartsWith("*$^&@") Then

                            objCustomFolder = New ReportScheduling.SharedFolderOptions
                            'Call Add property values in Custom Objects  
                            objCustomFolder.SharedFolderName = curNode.Text
                            IsIncludeSubFolder = objCustomFolder.IncludeSubFolders
                            intSubFolderLevel = objCustomFolder.SubFolderLevel
                            'adding in search xml node
                            If SharedFolders Is Nothing Then
                                SharedFolders = New Collection
                            End If
                            If Not SharedFolders.Contains(LCase(curNode.Text)) Then
                                SharedFolders.Add(objCustomFolder, LCase(curNode.Text))
                            End If
                            objCustomFolder = Nothing
                        End If

                        strNodeTag = String.Empty
                        If curNode.ImageKey = "checked1" And (Not (curNode.Tag = "server" Or curNode.Tag = "scanserver")) Then
                            strNodeTag = curNode.Tag
                        End If
                        'Export sahres from ary tree level
                        If Not blnIsCancelled Then
                            If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                                ' A checked child is seen twice, here and again in its own
                                ' recursive call. The list view key check keeps only this first
                                ' add. So its third argument is curNode.Parent.Parent,
                                ' which is the same ancestor its own recursive call passes.
                                AddFolderToListView(Me.ItemListView, curNode.Text, curNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' The recursive call re-tests curNode itself before its children, so every
                    ' child is handled both in this loop and in its own call. The keyed checks on
                    ' SharedFolders and the list view make the second pass add nothing.
                    SearchSharesSubNodes(curNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SearchSharesSubNodes")
        End Try
    End Sub


    '!--------------------------------------------------------------------------------------------------------------
    'Procedure	: AddFolderToListView
    'Description: To add the selected folder to the list
    'Parameters : Listview and Folder Path
    'Return Type: None
    'Notes		: None
    '!--------------------------------------------------------------------------------------------------------------
    Private Sub AddFolderToListView(ByRef lsvFolders As System.Windows.Forms.ListView, ByRef sFolder As String, ByVal strTreeParentTag As String)
        Try
            Dim strComputerName As String = String.Empty
            Dim strNetBiosDomainName As String = String.Empty
            Dim strDomainName As String = String.Empty
            Dim oDomainContr As Object = Nothing
            Dim lstItem As System.Windows.Forms.ListViewItem
            Dim blnIncludeSubFoldersBln As Boolean
            Dim intSubFolderLevel As Short

            '***********************************Code Added for evaluation*************************************
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                'gets assigned to varaible if 1 then set Eval as true 
                _isEvaluationMode = True
            Else
                _isEvaluationMode = False
            End If
            '***********************************End of Code***************************************************
            If Not lsvFolders Is Nothing Then
                Err.Clear()
                ' Items with a string key returns Nothing when no item has that key, so a folder
                ' already listed is skipped. Keys are lower-cased, so paths differing only in case
                ' count as one.
                lstItem = lsvFolders.Items(LCase(sFolder))

                If lstItem Is Nothing Then

                    If Not _isEvaluationMode Then
                        ' The third argument of Items.Add is the image key, so the ancestor text
                        ' from the tree search becomes the item's image key.
                        lstItem = lsvFolders.Items.Add(LCase(sFolder), sFolder, strTreeParentTag)

                        Err.Clear()

                        Dim objCustomFolder As ReportScheduling.SharedFolderOptions = New ReportScheduling.SharedFolderOptions

                        ''Call Add property values in Custom Objects            
                        objCustomFolder.SharedFolderName = sFolder
                        blnIncludeSubFoldersBln = objCustomFolder.IncludeSubFolders
                        intSubFolderLevel = objCustomFolder.SubFolderLevel

                        objCustomFolder = Nothing

                        ' A path from which no computer name is taken skips the lookup, and the
                        ' item gets an empty domain column.
                        If GetComputerNameFromUncPath(sFolder, strComputerName) Then

                            Call GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strNetBiosDomainName, strDomainName, oDomainContr)
                            If ISEmpty(strNetBiosDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                ' Returning here leaves the item added above in the list with no
                                ' domain sub-item.
                                Exit Sub
                            End If
                        End If
                        ' A new item holds only its text as sub-item 0, so the domain becomes the
                        ' second column.
                        lstItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strNetBiosDomainName))
                    Else
                        'code added not to accept shared folders more than 5 in evalution version 
                        If lsvFolders.Items.Count < 5 Then
                            lstItem = lsvFolders.Items.Add(LCase(sFolder), sFolder, strTreeParentTag)

                            Err.Clear()

                            Dim objCustomFolder As ReportScheduling.SharedFolderOptions = New ReportScheduling.SharedFolderOptions

                            ''Call Add property values in Custom Objects            
                            objCustomFolder.SharedFolderName = sFolder
                            blnIncludeSubFoldersBln = objCustomFolder.IncludeSubFolders
                            intSubFolderLevel = objCustomFolder.SubFolderLevel

                            objCustomFolder = Nothing

                            If GetComputerNameFromUncPath(sFolder, strComputerName) Then

                                Call GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strNetBiosDomainName, strDomainName, oDomainContr)
                                If ISEmpty(strNetBiosDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Sub
                                End If
                            End If
                            If lstItem.SubItems.Count > 1 Then
                                lstItem.SubItems(0).Text = strNetBiosDomainName
                            Else
                                lstItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strNetBiosDomainName))
                            End If
                        Else
                            ' The message is shown once per form instance; later refused folders
                            ' are dropped without notice.
                            If _evalLimitWarned = False Then
                                _evalLimitWarned = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, "NTFS Security Manager")
                                Exit Sub
                            End If
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "AddFolderToListview")

        End Try
    End Sub

    Public Sub ProcessServerShareInput()

        ' REPORT_ID "Report215" gives "215" and then 215. The remainder must be numeric and fit
        ' Int16, or CType throws, and this method has no handler.
        Dim reportNumber As Int16 = CType(Replace(REPORT_ID, "Report", ""), Int16)

        'For report number less than 220 the host list will come from the database
        If reportNumber < 220 Then

            Dim arrHostsOrBookMarksList As List(Of String) = New List(Of String)

            'Get host list form the Task
            LoadHostNames(REPORT_ID, arrHostsOrBookMarksList)

            Cursor.Current = Cursors.WaitCursor

            'If any host has no status data for the report then collect the shares of the hosts
            If Me.AnyReportMissing(arrHostsOrBookMarksList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then

                ProcessHostList(arrHostsOrBookMarksList)

            End If

            Cursor.Current = Cursors.Default

        End If
    End Sub


    '!--------------------------------------------------------------------------------------------------------------
    'Procedure	: ProcessHostList
    'Description: Gets all share folder and domain name
    'Parameters : List of host names
    '!--------------------------------------------------------------------------------------------------------------
    Private Sub ProcessHostList(ByVal p_arrTrustees As List(Of String))

        Dim strSearchPaths() As String = Nothing
        Dim objEnumerator As NTFSManagerAnalyser.Enumerator

        Dim selectedDomainUserNameandPasswordList As New List(Of DomainUserNameandPasswordInfo)

        ' These values are set on the shared GObj_DataHandler, the same object handed to the
        ' enumerator below, so they stay set after this method ends.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        'Object for enumeartion class
        objEnumerator = New NTFSManagerAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = GObj_DataHandler

        If Not p_arrTrustees Is Nothing Then
            ' With no hosts the array stays Nothing and the loop runs zero times, but the database
            ' check and collection still run with an empty list.
            If p_arrTrustees.Count > 0 Then
                ReDim strSearchPaths(p_arrTrustees.Count - 1)
            End If

            Dim strTemp As String
            For I As Integer = 0 To p_arrTrustees.Count - 1
                strTemp = String.Empty
                strTemp = p_arrTrustees(I).ToString()


                Dim rootFolder As String = String.Empty
                rootFolder = strTemp

                ' "DOM\srv" gives the search path "srv" and, below, the domain "DOM". Only the
                ' first backslash splits; with none, the domain stays empty and the whole name is
                ' used.
                If InStr(strTemp, "\") <> 0 Then
                    strTemp = Mid(strTemp, InStr(strTemp, "\") + 1)
                End If

                strSearchPaths(I) = strTemp

                Dim strDomainName As String = String.Empty

                If InStr(rootFolder, "\") <> 0 Then
                    strDomainName = Mid(rootFolder, 1, InStr(rootFolder, "\") - 1)
                End If

                Dim selecteddomainUserNamePassword As New DomainUserNameandPasswordInfo
                selecteddomainUserNamePassword = GetComputerDomainNameUserNamePasswordList(strTemp, Me.Handle.ToInt32(), strDomainName)
                selectedDomainUserNameandPasswordList.Add(selecteddomainUserNamePassword)

            Next

            ' Only back ends 0 and 1 get a check; any other value goes straight to collection.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            'Calling the Enumeration class
            objEnumerator.CollectFolderWithDictionary(selectedDomainUserNameandPasswordList, False)
        End If

        'Releasing the Enumerator Class object

        objEnumerator = Nothing
        strSearchPaths = Nothing
    End Sub

    Private Sub LoadHostNames(ByVal p_strTaskName As String, ByRef p_Evalresults As List(Of String))

        '***********************************************************************************
        'Defining the variables
        '***********************************************************************************
        Dim objDataConnectionCmd As Object = Nothing
        Dim objDataConnectionRs As Object = Nothing
        Dim bln As Boolean = False
        Dim isOpen As Boolean = False
        Dim strTable As String = String.Empty
        Dim strHostName As String

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'Open the Connection object
            objDataConnectionCmd = CreateObject("ADODB.Connection")
            bln = OpenConnection(objDataConnectionCmd, GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            '''Open the Connection object
            bln = OpenDBConnectionEx(objDataConnectionCmd, GObj_DataHandler.SingleSQLDbName("Power Search"))

            '''To get the table name
            strTable = GObj_DataHandler.GetTableResName("Power Search")
        End If
        ' If the connection fails, the list is returned unchanged. The recordset is closed only
        ' when it opened, and the connection whenever it opened.
        If bln = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Make a recordset object
                objDataConnectionRs = CreateObject("ADODB.Recordset")

                '''open the recordset for the search criterai
                isOpen = OpenRecordSet(objDataConnectionRs, "Select * from tblHostsListForObjectEnum where [TaskName] = " & Quotes(p_strTaskName), objDataConnectionCmd, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                'Make a recordset object
                isOpen = OpenRecordsetEx(objDataConnectionCmd, objDataConnectionRs, "Select * from [" & strTable & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(p_strTaskName))
            End If


            If isOpen = True Then

                'Loop untill object recordset eof
                Do While Not objDataConnectionRs.eof
                    strHostName = String.Empty

                    strHostName = objDataConnectionRs("Host Name").value

                    If Not ISEmpty(strHostName) Then
                        ' List.Contains compares case-sensitively, so host names differing only in
                        ' case are both kept. Empty names are skipped.
                        If Not p_Evalresults.Contains(strHostName) Then
                            p_Evalresults.Add(strHostName)
                        End If
                    End If

                    'Move Cursor to next
                    objDataConnectionRs.MoveNext()

                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    'close the recordset
                    CloseRecordset(objDataConnectionRs)
                Else
                    CloseRecordsetEx(objDataConnectionRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objDataConnectionCmd)
            Else
                CloseDBConnectionEx(objDataConnectionCmd)
            End If
        End If


    End Sub

    '!--------------------------------------------------------------------------------------------------------------
    'Procedure	: AnyReportMissing
    'Input		: Host list, report name, database name and table prefix
    'Output		: Boolean
    'Description: Checks whether any host of the list has no status data for the report
    'Return Type: Boolean
    'Calls		: HasData
    '!--------------------------------------------------------------------------------------------------------------
    Private Function AnyReportMissing(ByRef p_Hostcriteria As List(Of String), ByRef strReportNumber As String, ByRef strDbName As String, ByVal strResource As String) As Boolean

        Dim isMissing As Boolean
        Dim hostName As String
        Dim strQuery As String = String.Empty
        isMissing = False

        ' Keeps the text after the first hyphen: "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no hyphen InStr is 0 and the whole string is kept.
        Dim strReportName As String = Mid(strReportNumber, InStr(strReportNumber, "-") + 1)

        If p_Hostcriteria.Count > 0 Then

            ' Back end 0 queries tblStatus with no table prefix.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strResource = String.Empty
            End If

            For Each strHost As String In p_Hostcriteria
                ' "DOM\host1" gives "host1", and a name without a backslash is kept whole.
                ' Either way the Src compared is "\\" plus that name.
                If InStr(strHost, "\") <> 0 Then
                    hostName = Mid(strHost, InStr(strHost, "\") + 1)
                Else
                    hostName = strHost
                End If

                strQuery = "Select * from [" & strResource & "tblStatus]where [Src] = " & Quotes("\\" & hostName) & "  And [ReportName] = " & Quotes(strReportName)

                ' The first host with no status row ends the search. An empty list returns False,
                ' so nothing is collected.
                If Not HasData(strQuery, strDbName) Then
                    isMissing = True
                    Exit For
                End If
            Next
        End If

        Return isMissing
    End Function

    Private Sub ImportSharesFromFile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StepOneButton.Click
        On Error GoTo ErrorHandler
        ' The open-file dialog belongs to the main form and is reused, so FileName is cleared
        ' first to keep an earlier choice from being preselected.
        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.dlgOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me._importFilePath = My.Forms.MainForm.dlgOpen.FileName
            If Not ISEmpty(Me._importFilePath) Then

                mobjProcessingDialog = New ReportScheduling.ProgressDialogController
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
                ' The list count below is read only after this call returns.
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            ' Cancelling leaves the next-step button as it was.
            Exit Sub
        End If

        ' The next step is enabled only when at least one folder is listed.
        StepFourButton.Enabled = ItemListView.Items.Count > 0

        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "btnImport_Click")
    End Sub
End Class
End Namespace
