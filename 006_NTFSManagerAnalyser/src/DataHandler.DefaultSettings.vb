' Fills two settings tables with default 'Y' rows when they are empty, so a new back-end database
' starts with its tip flag and five pane and startup options set. Each table is opened as a
' recordset only to test for rows, inserts go straight through the connection, and the recordset
' is closed before the next table is read.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon

Partial Public Class DataHandler

#Region "SeedDefaultSettings"

    Private Sub SeedDefaultSettings(ByRef oADOConnection As Object)

        ' rs stays Object so its ADO members bind at run time; the MDB branch creates it directly,
        ' otherwise OpenRecordsetEx supplies it.
        Dim rs As Object = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rs = CreateObject("ADODB.Recordset")
            rs.Open("Select * from [tblTipSetting]", oADOConnection, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)
        Else
            Call mGlob.OpenRecordsetEx(oADOConnection, rs, "Select * from [tblTipSetting]")
        End If

        ' EOF and BOF are both true only for an empty result, so the row is added only to an empty
        ' table.
        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into [tblTipSetting] values ('Y')", , mGlob.adExecuteNoRecords)
        End If

        rs.Close()

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rs.Open("Select * from [tblCustomPropertySettings]", oADOConnection, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)
        Else
            Call mGlob.OpenRecordsetEx(oADOConnection, rs, "Select * from tblCustomPropertySettings")
        End If

        ' Emptiness is read once at open and rs is not re-read between inserts, so an empty table
        ' gets all five rows and a non-empty one gets none.
        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into tblCustomPropertySettings values ('ShowActionPane','Y')", , mGlob.adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into tblCustomPropertySettings values ('AutoHideMode','Y')", , mGlob.adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into tblCustomPropertySettings values ('ActionPaneAlertMSG','Y')", , mGlob.adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into tblCustomPropertySettings values ('ShowConfigPane','Y')", , mGlob.adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            Call oADOConnection.execute("insert into tblCustomPropertySettings values ('Startup','Y')", , mGlob.adExecuteNoRecords)
        End If

        rs.Close()

        rs = Nothing

    End Sub

#End Region

End Class
