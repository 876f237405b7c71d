' Looks up the host option and profile name saved for a report and enumeration object type in the
' temporary schedule database. It also enables the Next button only when the account filter holds
' non-blank text. LoadHostOptions opens a connection and then a forward-only, read-only recordset,
' walks every matching row, and closes the recordset before the connection. The wait cursor shows
' throughout.
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.CompilerServices

Imports Pelvera.NTFSManager
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Common
Imports Pelvera.ReportViewer.Manager

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    Public Enum ReportCategory

        BuiltinReportCategory_Unknown

        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS

        BuiltinReportCategory_PERMISSIONS_REPORTS

    End Enum

    ''' <summary>
    ''' Both ByRef outputs are overwritten on each row, so when several rows match, the last row's
    ''' values win. When no row matches, they keep the caller's values.
    ''' </summary>
    Private Sub LoadHostOptions(ByRef nHostOption As Integer, ByVal strReportName As String, ByVal strEnumObjectType As String, ByRef strProfileName As String)

        Dim adoConn As Object = Nothing

        Dim adoRs As Object = Nothing

        Dim strSQL As String

        Dim bIsEOF As Boolean

        Dim bResult As Boolean

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        'create a connection object
        adoConn = CreateObject("ADODB.Connection")

        strSQL = "Select distinct * from tblHostsListForObjectEnum where [Report Name] = " & mGlob.Quotes(strReportName) & " And [Enum Object Type] = " & mGlob.Quotes(strEnumObjectType)

        ' The recordset is only attempted, and the connection only closed, when this open
        ' succeeds.
        bResult = mGlob.OpenConnection(adoConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        If bResult = True Then


            'create a recordset object
            adoRs = CreateObject("ADODB.Recordset")

            bResult = mGlob.OpenRecordSet(adoRs, strSQL, adoConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)

            If bResult = True Then

                bIsEOF = adoRs.EOF

                While (Not adoRs.EOF)

                    ' A DBNull column becomes an empty string here and zero for HostOption below.
                    If IsDBNull(adoRs("ProfileName").Value) = False Then

                        strProfileName = adoRs("ProfileName").Value

                    Else

                        strProfileName = ""

                    End If

                    If IsDBNull(adoRs("HostOption").Value) = False Then

                        nHostOption = adoRs("HostOption").Value


                    Else

                        nHostOption = 0

                    End If


                    adoRs.MoveNext()

                End While

                ' Closing happens only when the recordset opened, and always before the connection
                ' closes.
                mGlob.CloseRecordset(adoRs, True)


            End If
            mGlob.CloseConnection(adoConn)
        End If

        mGlob.LockWindowUpdate(0)

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

    Private Sub ToggleNextButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles _txtAccountFilter.TextChanged

        ' Trim makes whitespace-only text count as empty, so "  " leaves Next disabled.
        If String.IsNullOrEmpty(_txtAccountFilter.Text.Trim) = False Then

            cmdNext.Enabled = True

        Else

            cmdNext.Enabled = False

        End If

    End Sub

End Class
End Namespace
