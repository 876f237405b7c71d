Imports Pelvera.Windows.Application
Imports System
Imports System.Drawing
Imports System.Management
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Pelvera.NTFSManager.DynamicAccessControl.DynamicAccessControl
Imports Pelvera.NTFSManager.Analyser.FolderAnalyser
Imports Pelvera.NTFSManager.Analyser.FileAnalyser
Imports Pelvera.NTFSManager.Analyser.FolderDecryption
Imports Pelvera.NTFSManager.Analyser.FileDecryption
Imports Pelvera.NTFSManager.Common.NTFSManagerCommon
Imports System.Threading
Imports System.Data.SqlClient
Imports Pelvera.NTFSManager.Analyser.NTFSShares
Imports Pelvera.NTFSManager.Analyser.NTFSAce
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSManager.Analyser.Schedule_Tasks
Imports Pelvera.ReportViewer.Manager

Namespace ReportScheduling
Partial Module DomainTreeHelpers
    Public ReportName As String
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef Category As String)
        Try
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for users and groups on files"
                    Category = "Builtin-reports"
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"
                    Category = "Builtin-reports"
                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"
                    Category = "Builtin-reports"
                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"
                    Category = "Builtin-reports"
                Case "Domains-Trust", "Current Status-Summary", "Display Configuration-Monitor Info", "Display Configuration-Video Adapter Info", "Domains-Applications", "Domains-Shares", "Domains-Summary", "Environment Info-Summary", "Hardware Info-BIOS Info", "Hardware Info-Disk Drives"
                    Category = "Domain reports"
                Case "Hardware Info-Physical Memory", "Hardware Info-Processors", "Hardware Info-Summary", "Internet Explorer Configuration-Summary", "Network Configuration-IP Configuration", "Network Configuration-Login Profiles", "Network Configuration-Network Adapters", "Network Configuration-Network Protocols", "Operating System & Hot Fixes-Hot Fixes", "Operating System & Hot Fixes-Operating System Configuration"
                    Category = "Domain reports"
                Case "Printer Info-Printers"
                    Category = "Domain reports"
                Case "Events-Application", "Events-Security", "Events-System", "Policies-Account Lockout", "Policies-Audit", "Policies-IP Security", "Policies-Password", "Policies-Security Options", "Policies-User Rights Assignment", "Services-Control", "Services-Dependency", "Services-General", "Shares and Resources-Current Sessions", "Shares and Resources-Data Sources", "Shares and Resources-Disks", "Shares and Resources-Open Files", "Shares and Resources-Others", "Shares and Resources-Printers", "Shares and Resources-Replication", "Shares and Resources-Scheduled Tasks", "Shares and Resources-Shares", "Users and Groups-General", "Users and Groups-Group-Members", "Users and Groups-Logon", "Users and Groups-Privileges", "Users and Groups-Status", "Users and Groups-User-Groups"
                    Category = "Server reports"
            End Select
            If Category = "" Then
                Category = "Unknown"
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub GetPreviousSettings(ByRef SmtpServerName As String, ByRef emailaddress As String)
        Dim objCn, objRs As Object
        Dim SQL As String = String.Empty
        Dim blnOpened As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                blnOpened = OpenConnection(objCn, CurrentPath("NTFSManagerInfo.src", True))
                If blnOpened Then
                    SQL = "Select * from [tblConfigSettings]"
                    blnOpened = OpenRecordSet(objRs, SQL, objCn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    If blnOpened Then
                        If Not objRs.Eof Then
                            SmtpServerName = objRs("Server Name").value
                            emailaddress = objRs("Email Address").value
                        End If
                    End If
                    CloseRecordset(objRs, True)
                End If
                CloseConnection(objCn)
            Else
                blnOpened = OpenDBConnectionEx(objCn, "NTFSSecurityManager-" & My.Computer.Name)
                If blnOpened Then
                    SQL = "Select * from [InfotblConfigSettings]"
                    blnOpened = OpenRecordsetEx(objCn, objRs, SQL)
                    If blnOpened Then
                        If Not objRs.Eof Then
                            SmtpServerName = objRs("Server Name").value
                            emailaddress = objRs("Email Address").value
                        End If
                    End If
                    CloseRecordsetEx(objRs)
                End If
                CloseDBConnectionEx(objCn)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetPreviousSettings")
        End Try
    End Sub
    Public Sub StoreConfigSettings(ByVal SmtpServerName As String, ByVal emailaddress As String)
        Dim objCn, objRs As Object
        Dim SQL As String = String.Empty
        Dim blnOpened As Boolean
        Dim backupdir As String = String.Empty, DatabasePath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objCn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                blnOpened = OpenConnection(objCn, CurrentPath("NTFSManagerInfo.src", True))
                If blnOpened Then
                    Zap("tblConfigSettings", CurrentPath("NTFSManagerInfo.src", True), "")
                    SQL = "select * from [tblConfigSettings] where 1=2"
                    blnOpened = OpenRecordSet(objRs, SQL, objCn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                    If blnOpened Then
                        objRs.AddNew()
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            objRs("Server Name") = ""
                        Else
                            objRs("Server Name") = SmtpServerName.ToString()
                        End If
                        objRs("Email Address") = emailaddress.ToString()
                        objRs.update()
                    End If
                    CloseRecordset(objRs, True)
                End If
                CloseConnection(objCn)
            Else
                blnOpened = OpenDBConnectionEx(objCn, "NTFSSecurityManager-" & My.Computer.Name)
                If blnOpened Then
                    ZapSQLTable("[InfotblConfigSettings]", "NTFSSecurityManager-" & My.Computer.Name, "")
                    SQL = "Select * from [InfotblConfigSettings] where 1=2"
                    blnOpened = OpenRecordsetEx(objCn, objRs, SQL)
                    If blnOpened Then
                        objRs.AddNew()
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            objRs("Server Name") = ""
                        Else
                            objRs("Server Name") = SmtpServerName.ToString()
                        End If
                        objRs("Email Address") = emailaddress.ToString()
                        objRs.update()
                    End If
                    CloseRecordsetEx(objRs)
                End If
                CloseDBConnectionEx(objCn)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "StoreConfigSettings")
        End Try
    End Sub
    Public Sub ShowTipTest(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon, ByVal xpoint As Integer, ByVal ypoint As Integer)

        Dim ad As Integer = wnd.Handle
        With infotip
            .OwnerDraw = False
            .ToolTipIcon = icon
            .ToolTipTitle = title
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(msg, wnd, xpoint, ypoint)
        End With
    End Sub
    Public Function ResizeColumntoSetforMinimumWidth(ByVal grd As DataGridView) As Boolean
        Dim Column As DataGridViewColumn
        Try
            If grd.Rows.Count = 1 Then
            ElseIf grd.Rows.Count > 1 Then
                Dim row As DataGridViewRow = grd.Rows(grd.Rows.Count - 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ResizeColumntoSetforMinimumWidth")
            Column = Nothing
        Finally
            Column = Nothing
        End Try
    End Function
End Module
End Namespace
