' Provides a filter dialog that builds an ordered list of condition strings for the active view
' and saves them in tblFilter, keyed by resource, tab, domain and host. Load reads that context
' and the node handler's default query. The first Activated event lists the query's columns and
' the saved conditions. Choosing a column fills its distinct values and the operators; the add
' buttons append AND/OR conditions, and the toolbar and keys add or remove parentheses. OK checks
' bracket balance, rewrites the saved rows, closes the form and calls NodeClicked. Every data step
' branches on ADConnectionManager.BackEndDatabase between the MDB helpers and the SQL "Ex"
' helpers.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
#Region "FilterForm - ARK Filter Form"
''' <summary>
''' Form-level fields hold the context captured in Load and the ADO objects that LoadVals and
''' SaveFiltCriteria share.
''' </summary>
Friend Class FilterForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Default query taken from the node handler in Load; LoadFields opens it to list columns, and
    ''' LoadVals reuses its FROM part to read distinct values.
    ''' </summary>
    Private strTable As String
    ''' <summary>
    ''' Domain and host narrow the saved-filter queries only when non-empty; an empty value leaves
    ''' that test out of the WHERE text but is still written into saved rows.
    ''' </summary>
    Private strDomain As String

    ''' <summary>
    ''' Resource name written as RLevel, and strTab as STab, in the key of every saved filter row.
    ''' </summary>
    Private strTabCap As String
    Private strHost As String
    Private strTab As String
    ''' <summary>
    ''' Connection and recordset shared by LoadVals and SaveFiltCriteria; in MDB mode they are
    ''' created in the Activated handler, and FormClosed drops them.
    ''' </summary>
    Private ADOConObj As Object = Nothing
    Private ADORecordSetfld As Object = Nothing

    ''' <summary>
    ''' Set False in Load and True on the first Activated, so the lists load once even though
    ''' Activated fires each time the form regains focus.
    ''' </summary>
    Private bolInit As Boolean
    ''' <summary>
    ''' Module name passed to WriteToLog by LoadConditions and LoadFields.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmFilter"

    ''' <summary>
    ''' Runs on every column change, including when Activated selects index 0. Values load before
    ''' operators because LoadOperator offers comparison operators only when cbValues has entries.
    ''' </summary>
    Private Sub cbField_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.SelectedIndexChanged
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.Refresh()
        '****Populate Field Values
        LoadVals(cbField.Text)

        '********Populate Operator********************
        Call LoadOperator()
        '********Populate Operator End********************
        cbOperator.SelectedIndex = 0
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' While the field, operator or value box has focus the add button is the default, so Enter
    ''' adds a condition; leaving the box makes OK the default again.
    ''' </summary>
    Private Sub cbField_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.Enter
        VB6.SetDefault(cbnAdd0, True)
    End Sub
    Private Sub cbField_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbField.Leave
        VB6.SetDefault(OkButton, True)
    End Sub

    ''' <summary>
    ''' Appends one condition made from field, operator and value. The sender's TabIndex picks the
    ''' conjunction: 6 gives AND, any other value OR, and the first row gets none.
    ''' </summary>
    Private Sub cbnAdd0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnAdd0.Click, cbnAdd1.Click
        Dim intIdx As Short
        Dim strConj As String
        intIdx = CShort(eventSender.TabIndex)
        If intIdx = 6 Then cbnAdd0.Text = "AND to Filter"
        'Get the group and put the condition in the listbox
        cbnAdd1.Enabled = True
        strConj = ""
        ' The conjunction is always four characters ("AND " or "OR  "), so toolbar1_Click, IsValid
        ' and ToolStatus can treat characters 1 to 4 of any later row as the conjunction and
        ' character 5 as where an opening parenthesis goes.
        If lbConditions.Items.Count <> 0 Then strConj = IIf(intIdx = 6, "AND ", "OR  ")
        ' Example: with one row listed, AND on [Owner] with "=" gives "AND [Owner] = " before the
        ' value is added.
        Dim ExecString As String = strConj & cbField.Text & " " & cbOperator.Text & " "

        ' Null operators take no value, giving for example "OR  [Size] Is Null".
        If InStr(cbOperator.Text, "Null") = 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Item data holds the column type code stored by LoadFields. For MDB, code 202
                ' goes through Quotes, code 7 is wrapped in # marks, and any other code is
                ' appended as typed.
                Select Case VB6.GetItemData(cbField, cbField.SelectedIndex)
                    Case 202
                        ExecString = ExecString & Quotes(cbValues.Text)
                    Case 7
                        ExecString = ExecString & "#" & cbValues.Text & "#"
                    Case Else
                        ExecString = ExecString & cbValues.Text
                End Select
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' For SQL, code 7 is wrapped in # marks and every other code, 200 included, goes
                ' through Quotes.
                Select Case VB6.GetItemData(cbField, cbField.SelectedIndex)
                    Case 200
                        ExecString = ExecString & Quotes(cbValues.Text)
                    Case 7
                        ExecString = ExecString & "#" & cbValues.Text & "#"
                    Case Else
                        ExecString = ExecString & Quotes(cbValues.Text)
                End Select
            End If
        End If
        lbConditions.Items.Add(ExecString)
        ' Selecting the new row raises SelectedIndexChanged, which runs ToolStatus.
        lbConditions.SelectedIndex = lbConditions.Items.Count - 1
    End Sub

    Private Sub cbnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' If IsValid fails the form stays open with its conditions. Otherwise the list is saved before
    ''' the form closes and NodeClicked runs for the active MDI child.
    ''' </summary>
    Private Sub cbnOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click

        If IsValid() Then
            '****Recut Filer with new Conditions
            SaveFiltCriteria()
            System.Windows.Forms.Application.DoEvents()
            Me.Close()
            NodeClicked(My.Forms.MainForm.ActiveMdiChild, False, "", "", False)
        End If

    End Sub

    Private Sub cbOperator_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.SelectedIndexChanged
        ' Hides the value box for the two Null operators, to match cbnAdd0_Click, which appends no
        ' value for them.
        cbValues.Visible = (InStr(cbOperator.Text, "Null") = 0)
        LblValues.Visible = cbValues.Visible
    End Sub

    Private Sub cbOperator_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Enter
        VB6.SetDefault(cbnAdd0, True)
    End Sub
    Private Sub cbOperator_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Leave
        VB6.SetDefault(OkButton, True)
    End Sub

    Private Sub cbValues_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Enter
        VB6.SetDefault(cbnAdd0, True)
    End Sub

    Private Sub cbValues_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Leave
        VB6.SetDefault(OkButton, True)
    End Sub

    ''' <summary>
    ''' Runs only once per form instance because of bolInit. LockWindowUpdate freezes painting
    ''' around each loading step, and passing 0 releases it.
    ''' </summary>
    Private Sub frmFilter_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        '*****LoadFields Operator Values********************************************************
        If bolInit Then Exit Sub

        bolInit = True
        '*******Load Fields*****************************************

        cbField.Items.Clear()
        cbValues.Items.Clear()
        cbOperator.Items.Clear()
        Me.Refresh()

        LockWindowUpdate(Me.Handle.ToInt32)
        ' In MDB mode this creates the form-level connection and recordset that LoadVals and
        ' SaveFiltCriteria later use.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ADOConObj = CreateObject("ADODB.Connection")
            ADORecordSetfld = CreateObject("ADODB.Recordset")
        End If

        '*******Load Fields*****************************************
        LoadFields()
        ' Selecting the first column raises SelectedIndexChanged, so that column's values and
        ' operators load right away.
        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0

        LockWindowUpdate(0)

        Me.Refresh()
        '*****LoadFields Operator Values********************************************************

        LockWindowUpdate(Me.Handle.ToInt32)
        ' Replaces the list with the saved conditions for this context; ToolStatus then matches
        ' the buttons to it.
        LoadConditions()

        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0

        '*****Assign Operator Values********************************************************
        ToolStatus()
        LockWindowUpdate(0)
        '******************Assign Operator Values********************************************************

    End Sub

    ''' <summary>
    ''' Load runs before the first Activated, so strTable and the context strings are set before
    ''' LoadFields and LoadConditions read them.
    ''' </summary>
    Private Sub frmFilter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim objDataHandler As NTFSManagerAnalyser.DataHandler
        Dim objBaseNodeHandler As Object
        Dim objMDIChild As Object
        Dim mnuCaption As String


        LockWindowUpdate(Me.Handle.ToInt32)
        bolInit = False
        objDataHandler = GObj_DataHandler

        ' The node handler name is the resource name without its last character, so "Registrys"
        ' gives "Registry".
        objBaseNodeHandler = CreateObjectForARKManager(objDataHandler.GStr_Resource.Substring(0, Len(objDataHandler.GStr_Resource) - 1))
        objMDIChild = My.Forms.MainForm.ActiveMdiChild
        SetDomain_Host(objMDIChild.tvwEnterprise, objDataHandler.GStr_Resource)

        objBaseNodeHandler.GObj_DataHandler = GObj_DataHandler
        ' Registry, folder and file views get resource properties set on the handler before its
        ' default query is read.
        If objDataHandler.GStr_Resource = "Registrys" Or objDataHandler.GStr_Tab = "Resources-Folders" Or objDataHandler.GStr_Tab = "Resources-Files" Then
            SetResourceProperties(objBaseNodeHandler, objDataHandler.GStr_Resource)
        End If


        ' The handler is only needed for this query and is dropped right after.
        strTable = objBaseNodeHandler.DefaultQuery

        objBaseNodeHandler = Nothing


        strTabCap = objDataHandler.GStr_Resource
        strDomain = objDataHandler.GStr_Domain
        strHost = objDataHandler.GStr_Host
        strTab = objDataHandler.GStr_Tab
        mnuCaption = GetDisplayTabNameFromInternalTabName(strTab)

        Me.Text = "Filter - " & mnuCaption

        objDataHandler = Nothing
        LockWindowUpdate(0)

    End Sub


    ''' <summary>
    ''' Drops the shared ADO references when the dialog closes.
    ''' </summary>
    Private Sub frmFilter_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ADOConObj = Nothing
        ADORecordSetfld = Nothing
    End Sub


    ''' <summary>
    ''' Keeps the parenthesis buttons in step with the row that is now selected.
    ''' </summary>
    Private Sub lbConditions_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbConditions.SelectedIndexChanged
        ToolStatus()
    End Sub

    Private Sub lbConditions_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lbConditions.KeyDown
        Dim KeyCode = eventArgs.KeyCode
        ' Dividing KeyData by &H10000 leaves only the modifier bits, so Control alone gives 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        On Error GoTo err_KeyDown
        ' Delete with Control alone clears every condition; Delete with any other modifiers
        ' removes the last row. Errors jump to the exit label and are ignored.
        If KeyCode = Keys.Delete Then
            If Shift = 2 Then
                toolbar1_Click(Toolbar1.Items.Item("clear"), New System.EventArgs())
            Else
                toolbar1_Click(Toolbar1.Items.Item("delete"), New System.EventArgs())
            End If
        End If
Exit_KeyDown:
        Exit Sub
err_KeyDown:
        GoTo Exit_KeyDown

    End Sub


    Private Sub lbConditions_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lbConditions.KeyPress
        Dim KeyAscii = Asc(eventArgs.KeyChar)
        On Error GoTo err_KeyPress

        ' Character codes 57, 48, 40 and 41 run the open, closeex, delopen and delclose actions.
        ' Errors are ignored, and the character is passed back unchanged.
        Select Case Chr(KeyAscii)
            Case ChrW(57)
                toolbar1_Click(Toolbar1.Items.Item("open"), New System.EventArgs())

            Case ChrW(48)
                toolbar1_Click(Toolbar1.Items.Item("closeex"), New System.EventArgs())

            Case ChrW(40)
                toolbar1_Click(Toolbar1.Items.Item("delopen"), New System.EventArgs())

            Case ChrW(41)
                toolbar1_Click(Toolbar1.Items.Item("delclose"), New System.EventArgs())

        End Select
Exit_KeyPress:
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
        Exit Sub
err_KeyPress:
        GoTo Exit_KeyPress


    End Sub

    ''' <summary>
    ''' Handles the click event on the toolbar
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub toolbar1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OpenButton.Click, closeex.Click, delopen.Click, delclose.Click, delete.Click, clear.Click
        ' Acts on the selected row, or on row 0 when none is selected. Rows after the first keep
        ' their conjunction, so parentheses go in or come out at character 5: "AND [A] = 1" opened
        ' becomes "AND ([A] = 1", while row 0 "[A] = 1" becomes "([A] = 1".
        Dim btnTB As System.Windows.Forms.ToolStripItem

        Dim intIdx As Short, strTemp As String, strKey As String

        btnTB = eventSender
        intIdx = lbConditions.SelectedIndex
        If intIdx = -1 Then intIdx = 0
        strTemp = VB6.GetItemString(lbConditions, intIdx)
        strKey = btnTB.Name
        Select Case strKey
            Case "open"
                If intIdx = 0 Then
                    strTemp = "(" & strTemp
                Else
                    strTemp = Microsoft.VisualBasic.Left(strTemp, 4) & "(" & Mid(strTemp, 5)
                End If
                VB6.SetItemString(lbConditions, intIdx, strTemp)
            Case "closeex"
                VB6.SetItemString(lbConditions, intIdx, strTemp & ")")
            Case "delopen"
                If intIdx = 0 Then
                    If Microsoft.VisualBasic.Left(strTemp, 1) = "(" Then strTemp = Mid(strTemp, 2)
                Else
                    ' Removes one opening parenthesis per click, only when one sits at character
                    ' 5.
                    If Mid(strTemp, 5, 1) = "(" Then strTemp = Microsoft.VisualBasic.Left(strTemp, 4) & Mid(strTemp, 6)
                End If
                VB6.SetItemString(lbConditions, intIdx, strTemp)
            Case "delclose"
                ' Removes at most one trailing ")" per click.
                If Microsoft.VisualBasic.Right(strTemp, 1) = ")" Then VB6.SetItemString(lbConditions, intIdx, Microsoft.VisualBasic.Left(strTemp, Len(strTemp) - 1))
            Case "delete"
                ' Removes the last row whatever is selected; the MouseMove tooltip names that row.
                lbConditions.Items.RemoveAt(lbConditions.Items.Count - 1)
                lbConditions.Refresh()

            Case "clear"
                lbConditions.Items.Clear()
                lbConditions.Refresh()
        End Select
        ' Re-enables or disables buttons to match the edited list.
        ToolStatus()
    End Sub

    ''' <summary>
    ''' Counts leading "(" and trailing ")" over all rows, skipping the four-character conjunction
    ''' on rows after the first, and compares only the totals, so order is not checked. Example:
    ''' "([A] = 1" and "OR  [B] = 2)" give 1 and 1 and pass; an empty list passes.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim cIdx As Short
        Dim iStrt As Short
        Dim shtOpenBrackets As Short
        Dim shtCloseBrackets As Short
        Dim strTemp As String
        iStrt = 0
        For cIdx = 0 To CShort(lbConditions.Items.Count - 1)
            strTemp = VB6.GetItemString(lbConditions, cIdx)
            If cIdx <> 0 Then strTemp = Mid(strTemp, 5)
            Do While Microsoft.VisualBasic.Left(strTemp, 1) = "("
                shtOpenBrackets = shtOpenBrackets + 1
                strTemp = Mid(strTemp, 2)
            Loop
            Do While Microsoft.VisualBasic.Right(strTemp, 1) = ")"
                shtCloseBrackets = shtCloseBrackets + 1
                strTemp = Microsoft.VisualBasic.Left(strTemp, Len(strTemp) - 1)
            Loop
        Next cIdx
        If shtOpenBrackets <> shtCloseBrackets Then
            ' On a mismatch the user is told and False is returned, so cbnOk_Click keeps the form
            ' open.
            MsgBox("Missing brackets'()' in the expression", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFSSecurityManager - Error")
            IsValid = False
            Exit Function

        End If
        IsValid = True
    End Function


    ''' <summary>
    ''' Reads the saved conditions for this context from tblFilter in Sno order. The local ADOConObj
    ''' hides the form field, so the shared connection is not touched here.
    ''' </summary>
    Private Sub LoadConditions()
        Dim bConOpen As Boolean
        Dim ADOConObj As Object
        Dim bRSetOpen As Boolean
        Dim ADORecordSet As Object
        Dim strMainSQL As String
        Dim strResName As String = String.Empty

        ADOConObj = Nothing : ADORecordSet = Nothing
        bConOpen = False : bRSetOpen = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ADOConObj = CreateObject("ADODB.Connection")
                ADORecordSet = CreateObject("ADODB.RecordSet")
                bConOpen = OpenConnection(ADOConObj, GObj_DataHandler.DbName("Filter"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Only SQL mode sets a table prefix from GetTableResName; in MDB mode strResName
                ' stays empty and the table reads as [tblFilter].
                strResName = GObj_DataHandler.GetTableResName("Filter")
                bConOpen = OpenDBConnectionEx(ADOConObj, GObj_DataHandler.SingleSQLDbName("Filter"))
            End If

            If bConOpen Then
                strMainSQL = "Select * from [" & strResName & "tblFilter] Where RLevel=" & Quotes(strTabCap) & _
                " And STab=" & Quotes(strTab)

                ' With an empty domain and a non-empty host, the WHERE text tests RLevel, STab and
                ' [Host Name] only.
                strMainSQL = strMainSQL & IIf(Len(strDomain) = 0, "", " And [Domain Name]=" & _
                Quotes(strDomain))

                strMainSQL = strMainSQL & IIf(Len(strHost) = 0, "", " And [Host Name]=" & _
                Quotes(strHost)) & " Order By Sno"

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bRSetOpen = OpenRecordSet(ADORecordSet, strMainSQL, ADOConObj, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRSetOpen = OpenRecordsetEx(ADOConObj, ADORecordSet, strMainSQL)
                End If

                If bRSetOpen Then
                    ' The list is cleared only when the recordset opened, so a failed open leaves
                    ' the current entries in place.
                    lbConditions.Items.Clear()
                    Do While Not ADORecordSet.EOF
                        lbConditions.Items.Add(ADORecordSet.Fields("Conditions").Value)
                        ADORecordSet.MoveNext()
                    Loop
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(ADORecordSet, True)
                Else
                    CloseRecordsetEx(ADORecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(ADOConObj)
            Else
                CloseDBConnectionEx(ADOConObj)
            End If

        Catch ex As Exception
            ' Failures are logged and the list keeps whatever it held before.
            WriteToLog(Err.Number, CStr(Err.Number), MODULE_NAME, "LoadConditions")
        Finally
            If Not ADOConObj = Nothing Then ADOConObj = Nothing
            If Not ADORecordSet = Nothing Then ADORecordSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gets the Fields of the default query and puts them in cbField
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadFields()
        'loads all built in fields
        Dim bRFlds As Boolean
        ' Opens strTable and reads only its column metadata. Each column except one excluded type
        ' code per backend (203 for MDB, 201 for SQL) is listed in brackets, with its type code as
        ' item data for cbnAdd0_Click to pick the value format.
        Dim bConOpen As Boolean
        Dim adoConObj As Object
        Dim adoRecordsetFlds As Object
        Dim intIdxF As Short

        adoConObj = Nothing
        adoRecordsetFlds = Nothing
        bConOpen = False : bRFlds = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                adoConObj = CreateObject("ADODB.Connection")
                adoRecordsetFlds = CreateObject("ADODB.RecordSet")
                bConOpen = OpenConnection(adoConObj, GObj_DataHandler.DbName("."))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bConOpen = OpenDBConnectionEx(adoConObj, GObj_DataHandler.SingleSQLDbName("."))

            End If
            If bConOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    bRFlds = OpenRecordSet(adoRecordsetFlds, strTable, adoConObj, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRFlds = OpenRecordsetEx(adoConObj, adoRecordsetFlds, strTable)

                End If
                If bRFlds Then
                    ' The column list is replaced only when the query opened.
                    cbField.Items.Clear()
                    For intIdxF = 0 To CShort(adoRecordsetFlds.Fields.Count - 1)
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            If adoRecordsetFlds.Fields(intIdxF).Type <> 203 Then
                                cbField.Items.Add("[" & adoRecordsetFlds.Fields(intIdxF).Name & "]")
                                VB6.SetItemData(cbField, cbField.Items.Count - 1, adoRecordsetFlds.Fields(intIdxF).Type)
                            End If
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            If adoRecordsetFlds.Fields(intIdxF).Type <> 201 Then
                                cbField.Items.Add("[" & adoRecordsetFlds.Fields(intIdxF).Name & "]")
                                VB6.SetItemData(cbField, cbField.Items.Count - 1, adoRecordsetFlds.Fields(intIdxF).Type)
                            End If
                        End If
                    Next intIdxF
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRecordsetFlds, True)
                Else
                    CloseRecordsetEx(adoRecordsetFlds)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoConObj)
            Else
                CloseDBConnectionEx(adoConObj)

            End If

        Catch ex As Exception
            ' Errors are logged, so the column list can stay empty, and Activated then selects
            ' nothing.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadFields")
        End Try
    End Sub


    ''' <summary>
    ''' Based on the Fields values will make different operators available
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadOperator()
        ' Depends on LoadVals having filled cbValues first. With values, six comparison operators
        ' come before the two Null tests and index 0 is "="; with none, only the Null tests remain
        ' and index 0 is "Is Null", which hides the value box.
        With cbOperator
            .Items.Clear()
            'Adds all operators to the combo box
            If cbValues.Items.Count <> 0 Then
                .Items.Add("=")
                .Items.Add(">")
                .Items.Add(">=")
                .Items.Add("<")
                .Items.Add("<=")
                .Items.Add("<>")
            End If
            .Items.Add("Is Null")
            .Items.Add("Is Not Null")
            .SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Perfromance Impact - Loads Values into cbvalues combo box
    ''' </summary>
    ''' <param name="iEvent"></param>
    ''' <remarks></remarks>
    Private Sub LoadVals(ByVal iEvent As String)
        ' Runs SELECT DISTINCT for the chosen column over the FROM part of strTable, using the
        ' shared form-level connection and recordset.
        Dim instIdx As Short
        Dim strTemp As String
        Dim strSelectSQL As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                OpenConnection(ADOConObj, GObj_DataHandler.DbName("."))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                OpenDBConnectionEx(ADOConObj, GObj_DataHandler.SingleSQLDbName("."))
            End If
            ' Finds the column name in strTable, then the nearest "." before it ("[" is swapped
            ' for a space of the same length so positions hold), then the nearest "," before that,
            ' and takes the text between them as the qualifier. Example: "Select T.Name, T.Size
            ' from T" with "[Size]" gives positions 18, 17 and 14, so the column becomes "
            ' T.[Size]".
            instIdx = InStr(strTable, Replace(Replace(iEvent, "[", ""), "]", ""))
            Dim index1 As Short = InStrRev(Replace(strTable, "[", " "), ".", instIdx)
            If index1 <> 0 Then
                instIdx = InStrRev(strTable, ",", index1)

                If instIdx <> 0 Then
                    iEvent = Mid(strTable, instIdx + 1, index1 - instIdx - 1) & "." & iEvent
                Else
                    iEvent = Replace(Microsoft.VisualBasic.Left(strTable, index1 - 1), "Select", "") & "." & iEvent
                End If
            End If
            ' This column is selected from Capacity under its displayed name.
            If iEvent = "[Capacity (MB)]" Then
                iEvent = "Capacity As [Capacity (MB)]"
            End If
            ' The example becomes "Select Distinct  T.[Size] from T"; the FROM part starts at the
            ' first " from", matched without regard to case.
            strSelectSQL = "Select Distinct " & iEvent & Mid(strTable, InStr(LCase(strTable), " from"))
            ' Only an exact-case "Order By" is found; the text from it to the end is cut off.
            If InStr(strSelectSQL, "Order By") > 0 Then
                strSelectSQL = Microsoft.VisualBasic.Left(strSelectSQL, InStr(strSelectSQL, "Order By") - 1)
            End If


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                OpenRecordSet(ADORecordSetfld, strSelectSQL, ADOConObj, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                OpenRecordsetEx(ADOConObj, ADORecordSetfld, strSelectSQL)
            End If
            cbValues.Items.Clear()
            Do While Not ADORecordSetfld.EOF
                ' Null values are skipped, and each value is added as text.
                If Not IsDBNull(ADORecordSetfld.Fields(0).Value) Then
                    strTemp = ADORecordSetfld.Fields(0).Value
                    cbValues.Items.Add(strTemp)
                    strTemp = String.Empty
                End If
                ADORecordSetfld.MoveNext()
            Loop
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(ADORecordSetfld, False)
            Else
                CloseRecordsetEx(ADORecordSetfld)
            End If
            ADOConObj.Close()
            ' The first value is preselected when any exist.
            If cbValues.Items.Count <> 0 Then cbValues.SelectedIndex = 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "FILTER OPERATION", "Filter Load values Returned Error")
            ' On failure the error is logged, and the connection is closed only if it is still
            ' open.
            If ADOConObj IsNot Nothing AndAlso ADOConObj.State <> 0 Then ADOConObj.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sets button labels and enabled states from the list. The second add button is usable only
    ''' once a first condition exists.
    ''' </summary>
    Private Sub ToolStatus()
        Dim strTemp As String

        If lbConditions.Items.Count > 0 Then
            cbnAdd0.Text = "&AND to Filter"
            cbnAdd1.Enabled = True
        Else
            '****Only first Record is possible
            cbnAdd1.Enabled = False
            cbnAdd0.Text = "&Add to Filter"
        End If

        Toolbar1.Items.Item("clear").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items.Item("delete").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items.Item("open").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items.Item("closeex").Enabled = lbConditions.Items.Count > 0
        If lbConditions.Items.Count = 0 Then
            Toolbar1.Items.Item("delclose").Enabled = False
            Toolbar1.Items.Item("delopen").Enabled = False
            Exit Sub
        End If
        ' Checks the selected row, or row 0 when none is selected, with the same character-5 rule
        ' for rows after the first that toolbar1_Click uses.
        strTemp = IIf(lbConditions.SelectedIndex = -1, VB6.GetItemString(lbConditions, 0), VB6.GetItemString(lbConditions, lbConditions.SelectedIndex))

        If lbConditions.SelectedIndex <= 0 Then
            Toolbar1.Items.Item("delopen").Enabled = (Microsoft.VisualBasic.Left(strTemp, 1) = "(")
        Else
            Toolbar1.Items.Item("delopen").Enabled = Mid(strTemp, 5, 1) = "("
        End If
        Toolbar1.Items.Item("delclose").Enabled = Microsoft.VisualBasic.Right(strTemp, 1) = ")"

    End Sub

    ''' <summary>
    ''' Replaces the saved rows for this context with the list contents, using the shared form-level
    ''' connection and recordset.
    ''' </summary>
    Private Sub SaveFiltCriteria()
        Dim intIdx As Short
        Dim strDBName As String = String.Empty
        Dim bConOpen As Boolean


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            OpenConnection(ADOConObj, GObj_DataHandler.DbName("Filter"))
            OpenRecordSet(ADORecordSetfld, "Select * from tblFilter Where RLevel=" & Quotes(strTabCap) & _
                    " And STab=" & Quotes(strTab) & _
                    IIf(Len(strDomain) = 0, "", " And [Domain Name]=" & Quotes(strDomain)) & _
                    IIf(Len(strHost) = 0, "", " And [Host Name]=" & _
                    Quotes(strHost)) & " Order By Sno", ADOConObj, CursorType.adOpenDynamic, LockType.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bConOpen = OpenDBConnectionEx(ADOConObj, GObj_DataHandler.SingleSQLDbName("Filter"))
            If bConOpen Then
                strDBName = GObj_DataHandler.GetTableResName("Filter")
                OpenRecordsetEx(ADOConObj, ADORecordSetfld, _
                     "Select * from [" & strDBName & "tblFilter] Where RLevel=" & Quotes(strTabCap) & _
                        " And STab=" & Quotes(strTab) & _
                        IIf(Len(strDomain) = 0, "", " And [Domain Name]=" & Quotes(strDomain)) & _
                        IIf(Len(strHost) = 0, "", " And [Host Name]=" & _
                        Quotes(strHost)) & " Order By Sno")
            End If
        End If

        ' Requeries after each delete so EOF reflects the rows still matching; the loop ends when
        ' none are left.
        Do While Not ADORecordSetfld.EOF
            ADORecordSetfld.Delete()
            ADORecordSetfld.requery()
        Loop
        ' Sno is the list position plus one, so three conditions are saved as 1, 2 and 3, and
        ' LoadConditions' ORDER BY Sno brings them back in list order. An empty list just deletes
        ' the saved filter.
        For intIdx = 0 To CShort(lbConditions.Items.Count - 1)
            ADORecordSetfld.AddNew()
            ADORecordSetfld("RLevel") = strTabCap
            ADORecordSetfld("Domain Name") = strDomain
            ADORecordSetfld("Host Name") = strHost
            ADORecordSetfld("STab") = strTab
            ADORecordSetfld("Sno") = intIdx + 1
            ADORecordSetfld("Conditions") = VB6.GetItemString(lbConditions, intIdx)
            ADORecordSetfld.Update()
        Next intIdx
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(ADORecordSetfld, False)
        Else
            CloseRecordsetEx(ADORecordSetfld)
        End If
        ' Closes the shared connection; the form-level objects stay for the next LoadVals or save.
        ADOConObj.Close()

    End Sub


    Private Sub toolbar1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Toolbar1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        ' While delete is enabled the tooltip names the last condition, the one that delete
        ' removes.
        If Toolbar1.Items.Item("delete").Enabled Then
            Toolbar1.Items.Item("delete").ToolTipText = "Delete : " & VB6.GetItemString(lbConditions, lbConditions.Items.Count - 1)
        Else
            Toolbar1.Items.Item("delete").ToolTipText = "Delete Condition       [Keyboard : Del]"
        End If

    End Sub

End Class
#End Region

End Namespace
