' Keeps the stored domain list filled and maps resource names to their data files.
' RefreshDomainList can first reconnect to Active Directory and empty the domain and server
' tables. Then, only when the domain table holds no rows, it hands the fill to a late-bound
' NTFSManagerSupport.ARKInfo object. DbName supplies the file paths that RefreshDomainList reads
' and clears, built on GStr_Path.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports System.Math
Imports NTFSManagerCommon

Partial Public Class DataHandler

#Region "Save Methods"

    Private Sub RefreshDomainList(Optional ByRef AbDoInitializeADConnections As Boolean = False)
        ' Any error jumps to L0 and resumes at the statement after the one that failed, so a
        ' failed delete, query or COM call never stops the method; later steps run with whatever
        ' state was left.
        On Error GoTo L0
        Dim LStr_Path As String = String.Empty
        Dim objConnect As Object = Nothing
        Dim objrs As Object = Nothing
        Dim Obool_SQLConnected As Boolean = False
        Dim oBool_dbOpen As Boolean = False
        Dim objARKInfo As Object
        Dim LStr_APPDB As String = String.Empty
        If AbDoInitializeADConnections Then Call ADConnectionManager.ConnectUsingInVisibleMode()
        ' Tables are emptied only when the flag is set; otherwise existing rows stay and the fill
        ' below runs only if the domain table is empty.
        If AbDoInitializeADConnections = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Data.DatabaseModule.DeleteTableRows("tblDomains", DbName("DomainList"), "")
                Data.DatabaseModule.DeleteTableRows("tblServers", DbName("DomainList"), "")
            Else
                ' The SQL table names get this prefix, e.g. [MainDBtblDomains]. On Access it
                ' stays empty, giving [tblDomains].
                LStr_APPDB = "MainDB"
                Data.DatabaseModule.ZapSQLTable("[" & LStr_APPDB & "tblDomains]", SingleSQLDbName("DomainList"), "")
                Data.DatabaseModule.ZapSQLTable("[" & LStr_APPDB & "tblServers]", SingleSQLDbName("DomainList"), "")
            End If
        End If
        ' The check decides whether a fill is needed at all: the Access backend reads the
        ' DomainList file, the SQL backend the name from SQLDbName.
        If Not Data.DatabaseModule.HasData(String.Concat("Select * from [", LStr_APPDB, "tblDomains]"), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, DbName("DomainList"), SQLDbName("DomainList")))) Then
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            With objARKInfo
                .ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                Else
                    .IsMDB = False

                    ' The 1=2 filter matches no rows, so this yields an empty recordset tied to
                    ' the SQL domain table, which ARKInfo receives through rsSQLConnct; if no
                    ' connection opens, the method leaves without filling.
                    Obool_SQLConnected = NTFSManagerCommon.mGlob.GetSQLRecordSet(objConnect, objrs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2")
                    If Obool_SQLConnected = False Then Exit Sub
                    .rsSQLConnct = objrs
                End If
                ' The DomainList file path is passed on both backends; only IsMDB and rsSQLConnct
                ' differ between them.
                .GetDomainList(DbName("DomainList"))
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' The recordset is closed before the connection it was opened on.
                    NTFSManagerCommon.mGlob.CloseRecordsetEx(objrs)
                    NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnect)
                End If
            End With
            objARKInfo = Nothing
        End If
        Exit Sub
L0:
        Resume Next
    End Sub

#End Region

    ''' <summary>
    ''' Maps a resource name to its data file path, with "." standing for the current GStr_Resource.
    ''' For example "ServerList" gives GStr_Path &amp; "NTFSManagerMain.lst", the same file as
    ''' "DomainList". Names not listed give an empty string.
    ''' </summary>
    Public Function DbName(ByVal AStr_Resource As String) As String
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If
        Dim LStr_DbName As String
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                LStr_DbName = GStr_Path & "NTFSManagerInfo.src"
            Case "DomainList", "ServerList"
                LStr_DbName = GStr_Path & "NTFSManagerMain.lst"
            Case "Domains"
                LStr_DbName = GStr_Path & "NTFSManagerDom.ark"
            Case "Resources", "Shares and Resources"
                LStr_DbName = GStr_Path & "NTFSManagerResource.ark"
            Case "Applications"
                LStr_DbName = GStr_Path & "NTFSManagerApplication.ark"
            Case "Reports"
                LStr_DbName = GStr_Path & "NTFSManagerBR.ark"
            Case "TempScheduleInfo"
                LStr_DbName = GStr_Path & "tmpSchduleInfo.ark"
            Case "Enumerator"
                LStr_DbName = GStr_Path & "Enumeration.ark"
            Case "EvalSettings"
                ' This is the only entry not built from GStr_Path; its path comes from
                ' CurrentPathNew.
                LStr_DbName = NTFSManagerCommon.mGlob.CurrentPathNew("ARKevn.dat", True)
            Case "Archive"
                LStr_DbName = GStr_Path & "Archive.src"
            Case "Power Search"
                LStr_DbName = GStr_Path & "PowerSearch.dat"
            Case "Permission Manager"
                LStr_DbName = GStr_Path & "PermissionManager.dat"
            Case "ViewReport"
                LStr_DbName = GStr_Path & "ViewReport.dat"
            Case Else
                LStr_DbName = ""
        End Select
        Return LStr_DbName
    End Function

End Class
