' Lets the user pick which columns of the current resource view are shown, and stores that choice
' as a bracketed field list in the tblCustomView table under the resource, tab, domain and host
' taken from GObj_DataHandler. On load, the form reads that context and gets a default query from
' a property object. FillLstFields then lists the query's columns, all checked, and
' FillLstSelectFields unchecks those missing from the stored list. OK replaces the stored rows and
' refreshes the active MDI child. All these steps share one connection field and one recordset
' field, so they must run one after another.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon

Namespace ReportScheduling
Friend Class CustomViewForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These four fields form the key of the stored row. They are copied from GObj_DataHandler
    ''' during Load and used by both the read query and the save query.
    ''' </summary>
    Private mStr_RLevel As String
    Private mStr_Domain As String
    Private mStr_Host As String
    Private mStr_Tab As String
    ''' <summary>
    ''' The connection and recordset are reused by FillLstFields, FillLstSelectFields and the OK
    ''' handler. Each of them opens these objects and closes them again before the next one runs.
    ''' </summary>
    Private mObj_ActiveConn As Object = Nothing
    Private mObj_ActiveTable As Object = Nothing
    ''' <summary>
    ''' Holds the name of the first column of the default query, or an empty string for Policies. OK
    ''' puts it at the front of every stored list, so that column is always kept.
    ''' </summary>
    Private mStr_ResName As String
    Dim mStr_DefaultQuery As String
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
        SetSelected(LstFields, False)
    End Sub
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        On Error GoTo ErrHandler
        Dim Str_SFields As String
        Dim I As Short
        Dim Str_Sql As String
        Dim tmpTblResName As String
        Dim Bool_Status As Boolean
        Dim Bool_NoRecord As Boolean
        tmpTblResName = String.Empty

        Str_SFields = ""
        Bool_Status = False
        Bool_NoRecord = False
        ' Only Policies needs this guard. For other resources the name column is always added, so
        ' even an empty selection saves a row. For Policies an empty selection would build no
        ' list, save no row, and be read back as all columns.
        If LstFields.CheckedIndices.Count = 0 And GObj_DataHandler.GStr_Resource = "Policies" Then
            MsgBox("Select at least one field", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If
        ' When every field is checked, no field list is built, so the saved rows are deleted and
        ' none is added. No saved row means all columns are shown, because the load step leaves
        ' every item checked when nothing matches.
        If Not LstFields.CheckedIndices.Count = LstFields.Items.Count Then
            For I = 0 To LstFields.Items.Count - 1
                If LstFields.GetItemChecked(I) Then
                    ' If items A and C are checked, this builds "[A], [C], ". The name column goes
                    ' in front in the next step, and the trailing separator is removed before
                    ' saving.
                    Str_SFields = Str_SFields & "[" & VB6.GetItemString(LstFields, I) & "], "
                End If
            Next
            If GObj_DataHandler.GStr_Resource <> "Policies" Then
                Str_SFields = "[" & mStr_ResName & "], " & Str_SFields
            End If
        End If
        ' For the SQL back end, the table name gets a prefix from GetTableResName. For MDB,
        ' tmpTblResName stays empty, so the table is plain [tblCustomView].
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Bool_Status = OpenConnection(mObj_ActiveConn, GObj_DataHandler.DbName("CustomView"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Bool_Status = OpenDBConnectionEx(mObj_ActiveConn, GObj_DataHandler.SingleSQLDbName("CustomView"))
            tmpTblResName = GObj_DataHandler.GetTableResName("CustomView")
        End If

        If Bool_Status Then
            Str_Sql = "Select * from [" + tmpTblResName + "tblCustomView] Where RLevel=" & Quotes(mStr_RLevel) & " And STab=" & Quotes(mStr_Tab)
            ' The domain and host filters are added only when those values are non-empty. With an
            ' empty domain, rows for any domain match and are deleted.
            Str_Sql = Str_Sql & IIf(Len(mStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(mStr_Domain))
            Str_Sql = Str_Sql & IIf(Len(mStr_Host) = 0, "", " And [Host Name]=" & Quotes(mStr_Host))
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Bool_Status = OpenRecordSet(mObj_ActiveTable, Str_Sql, mObj_ActiveConn, CursorType.adOpenForwardOnly, LockType.adLockPessimistic)
            Else
                Bool_Status = OpenRecordsetEx(mObj_ActiveConn, mObj_ActiveTable, Str_Sql)
            End If

            If Bool_Status Then
                ' Every existing row for this level, tab, domain and host is removed before the new
                ' one is added. The requery after each delete brings up the next matching row, and
                ' makes the recordset reflect the deletes before AddNew.
                Do While Not mObj_ActiveTable.EOF
                    mObj_ActiveTable.Delete()
                    mObj_ActiveTable.requery()
                Loop
                If Len(Str_SFields) > 0 Then
                    ' Removes the trailing ", " so that "[N], [A], " is stored as "[N], [A]".
                    Str_SFields = Strings.Left(Str_SFields, Len(Str_SFields) - 2)
                    mObj_ActiveTable.AddNew()
                    mObj_ActiveTable("RLevel") = mStr_RLevel
                    mObj_ActiveTable("Domain Name") = mStr_Domain
                    mObj_ActiveTable("Host Name") = mStr_Host
                    mObj_ActiveTable("STab") = mStr_Tab
                    mObj_ActiveTable("SFields") = Str_SFields
                    mObj_ActiveTable.Update()
                    If Err.Number <> 0 Then
                        mGlob.WriteToLog(Err.Number, Err.Description, "Update RecordSetFail-CustomizeFields", "Opeartion(OK)")
                        mObj_ActiveTable.CancelUpdate()
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mObj_ActiveTable, False)
                Else
                    CloseRecordsetEx(mObj_ActiveTable)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(mObj_ActiveConn)
            Else
                CloseDBConnectionEx(mObj_ActiveConn)
            End If

        End If

        ' The form closes first. The active MDI child then has its domain and host reset, is
        ' refreshed, and is reloaded through NodeClicked so the new column choice takes effect.
        Me.Close()
        If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
            SetDomain_Host(CType(My.Forms.MainForm.ActiveMdiChild, Object).tvwEnterprise, GObj_DataHandler.GStr_Resource)
        End If
        My.Forms.MainForm.ActiveMdiChild.Refresh()

        NodeClicked(My.Forms.MainForm.ActiveMdiChild, False, "", "", False)

' This block is reached both by falling through after a normal run and through Resume from
' ErrHandler. Any objects still referenced are closed and set to Nothing.
Cleanup:
        If Not mObj_ActiveTable Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(mObj_ActiveTable, False)
            Else
                CloseRecordsetEx(mObj_ActiveTable)
            End If

            mObj_ActiveTable = Nothing
        End If
        If Not mObj_ActiveConn Is Nothing Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(mObj_ActiveConn)
            Else
                CloseDBConnectionEx(mObj_ActiveConn)
            End If

            mObj_ActiveConn = Nothing
        End If
        Exit Sub
ErrHandler:
        ' An error is logged and control jumps to Cleanup. If the error came before Me.Close, the
        ' form stays open.
        mGlob.WriteToLog(Err.Number, Err.Description, "CustomizeFields", "Operation(Ok)")
        Resume Cleanup

    End Sub
    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        SetSelected(LstFields, True)
    End Sub
    Private Sub frmCustomView_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim Obj_Prop As Object
        Obj_Prop = Nothing
        Dim Bool_Status As Boolean
        Bool_Status = False
        Dim Bool_NoRecord As Boolean
        Bool_NoRecord = False


        ' Only the MDB back end creates the ADO objects here. They are then reused by the fill
        ' methods and the OK handler.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mObj_ActiveConn = CreateObject("ADODB.Connection")
            mObj_ActiveTable = CreateObject("ADODB.Recordset")
        End If

        With GObj_DataHandler
            Me.Text = "Custom View - " + GetDisplayTabNameFromInternalTabName(.GStr_Tab) + ""
            ' The last character of the resource name is dropped before the object is created, so
            ' "Registrys" becomes "Registry".
            Obj_Prop = CreateObjectForARKManager(.GStr_Resource.Substring(0, Len(.GStr_Resource) - 1))
            If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
                SetDomain_Host(CType(My.Forms.MainForm.ActiveMdiChild, Object).tvwEnterprise, .GStr_Resource)
            End If


            Obj_Prop.GObj_DataHandler = GObj_DataHandler
            mStr_RLevel = .GStr_Resource
            mStr_Domain = .GStr_Domain
            mStr_Host = .GStr_Host
            mStr_Tab = .GStr_Tab
            ' The server box shows the domain when one is set, and the host otherwise.
            Me.TxtServerName.Text = IIf(Len(.GStr_Domain) = 0, .GStr_Host, .GStr_Domain)
            ' Resource properties are set only for registry resources and for folder and file
            ' tabs, and this happens before DefaultQuery is read.
            If .GStr_Resource = "Registrys" Or .GStr_Tab = "Resources-Folders" Or .GStr_Tab = "Resources-Files" Then
                SetResourceProperties(Obj_Prop, .GStr_Resource)
            End If
            ' FillLstFields opens this query only to learn its column names.
            mStr_DefaultQuery = Obj_Prop.DefaultQuery


            Obj_Prop = Nothing
        End With
        ' The order matters here. FillLstSelectFields can only uncheck items that FillLstFields
        ' has already added.
        FillLstFields()
        FillLstSelectFields()
    End Sub
    ''' <summary>
    ''' The references are only released here. The fill methods have already closed the objects.
    ''' </summary>
    Private Sub frmCustomView_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        mObj_ActiveConn = Nothing
        mObj_ActiveTable = Nothing
    End Sub

    Private Sub FillLstFields()

        Dim Bool_Status As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Column names come from the "." database, while the saved selection is read from and
            ' written to the "CustomView" database.
            OpenConnection(mObj_ActiveConn, GObj_DataHandler.DbName("."))
            OpenRecordSet(mObj_ActiveTable, mStr_DefaultQuery, mObj_ActiveConn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Bool_Status = OpenDBConnectionEx(mObj_ActiveConn, GObj_DataHandler.SingleSQLDbName("."))
            If Bool_Status Then OpenRecordsetEx(mObj_ActiveConn, mObj_ActiveTable, mStr_DefaultQuery)
        End If

        LstFields.Items.Clear()
        Dim i_FieldIndex As Short
        ' Take columns N, A and B. For other resources the list shows A and B, and N becomes
        ' mStr_ResName. For Policies all three are listed and mStr_ResName is empty.
        i_FieldIndex = IIf(GObj_DataHandler.GStr_Resource = "Policies", 0, 1)
        mStr_ResName = IIf(i_FieldIndex = 1, mObj_ActiveTable.Fields(0).Name, "")
        Do While i_FieldIndex < mObj_ActiveTable.Fields.Count
            LstFields.Items.Add(mObj_ActiveTable.Fields(i_FieldIndex).Name)
            ' Each item starts checked, so if no saved row matches, every column stays selected.
            LstFields.SetItemChecked(LstFields.Items.Count - 1, True)
            i_FieldIndex = i_FieldIndex + 1
        Loop
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(mObj_ActiveTable, False)
        Else
            CloseRecordsetEx(mObj_ActiveTable)
        End If
        ' The connection is closed, but the objects are kept for FillLstSelectFields to reuse.
        mObj_ActiveConn.Close()

    End Sub
    Private Sub FillLstSelectFields()
        Dim I As Short
        Dim Str_Fields As String
        Dim tmpTblResName As String

        tmpTblResName = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            tmpTblResName = GObj_DataHandler.GetTableResName("CustomView")
        End If

        Str_Fields = "Select SFields from [" + tmpTblResName + "tblCustomView] Where RLevel=" & Quotes(mStr_RLevel) & " And STab=" & Quotes(mStr_Tab)
        Str_Fields = Str_Fields & IIf(Len(mStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(mStr_Domain))
        Str_Fields = Str_Fields & IIf(Len(mStr_Host) = 0, "", " And [Host Name]=" & Quotes(mStr_Host))
        Dim Bool_Status As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            OpenConnection(mObj_ActiveConn, GObj_DataHandler.DbName("CustomView"))
            OpenRecordSet(mObj_ActiveTable, Str_Fields, mObj_ActiveConn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Bool_Status = OpenDBConnectionEx(mObj_ActiveConn, GObj_DataHandler.SingleSQLDbName("CustomView"))
            If Bool_Status Then OpenRecordsetEx(mObj_ActiveConn, mObj_ActiveTable, Str_Fields)
        End If

        ' Each matching row can uncheck items but none re-checks them. With several rows, an item
        ' stays checked only if every row lists it.
        Do While Not mObj_ActiveTable.EOF
            For I = 0 To LstFields.Items.Count - 1
                ' Matching on the full bracketed name keeps "[Size]" from matching inside
                ' "[FileSize]". InStr returns 0 when the name is absent, and then the item is
                ' unchecked.
                If InStr(mObj_ActiveTable("SFields").value, "[" & VB6.GetItemString(LstFields, I) & "]") = 0 Then
                    LstFields.SetItemChecked(I, False)
                End If
            Next
            mObj_ActiveTable.MoveNext()
        Loop
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(mObj_ActiveTable, False)
        Else
            CloseRecordsetEx(mObj_ActiveTable)
        End If
        mObj_ActiveConn.Close()

    End Sub

End Class
End Namespace
