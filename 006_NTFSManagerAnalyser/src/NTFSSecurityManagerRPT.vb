' The product's report component NTFSSecurityManagerRPT, written from its callers: Resources
' (Reports.CollectSharedPermissions, the folder permission reports it does not hand to 002's
' BuiltinReports, i.e. Report213; Reports.GatherReportShares, the share reports Report16/17, on
' 002 PermissionManager.GetHostShares) and ARKStandardReports (002 BuiltinReports and frmApplyCAP, the
' domain controller of a domain). Only the members the parts call are here; the folder walk and its
' permission rows are 002 BuiltinReports' own, the DC lookup is 007 mGlob.GetPDCName.
Namespace NTFSSecurityManagerRPT

    <Runtime.InteropServices.ProgId("NTFSSecurityManagerRPT.Resources")>
    Public Class Resources
        Public Property WndHandle As Integer
        Public Property ErrorLogFileName As String = ""
        Public Property DBFileName As String = ""
        Public Property ReportID As String = ""
        Public Property ReportStatusWndHandle As Integer
        Public Property FolderNameWndHandle As Integer
        Public Property ReportCancelStatus As Integer
        Public Property IsMDB As Boolean = True
        Public Property rsShareProp As Object
        Public Property rsShareSecurity As Object

        ''' <summary>
        ''' Walks the listed shared folders and stores their folder rows in strPropTable and their
        ''' permission rows in strSecurityTable, through 002 BuiltinReports as Report211 does.
        ''' </summary>
        Public Sub GetFolderPermissions(ByVal varFolders() As Object, ByVal varEnumSubFolders() As Object, ByVal varSubFolderLevels() As Object, ByVal strPropTable As String, ByVal strSecurityTable As String, ByVal blnHideIdenticalPermissions As Boolean)
            Dim objBuiltin As New NTFSManagerDataCom.BuiltinReports
            With objBuiltin
                .AppPath = Data.DatabaseModule.GStr_AppPath
                .ReportId = ReportID
                .ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
                .ErrorLogFileName = ErrorLogFileName
                .MainWindowHandle = FolderNameWndHandle
                .IsInteractive = IIf(WndHandle <> 0, "Y", "N")
                ' No domain is named for these folders, so no domain controller is looked up.
                .GetSharesPermissionsForFolders(varFolders, varEnumSubFolders, varSubFolderLevels, strPropTable, strSecurityTable, blnHideIdenticalPermissions, New Object(UBound(varFolders)) {})
            End With
        End Sub

        ''' <summary>
        ''' The shares of the listed computers ("\\HOST"), or with blnDomains of the computers of the
        ''' listed domains (002 Network), into tblShare (DomainName ' ' for a computer on its own):
        ''' a special share (C$, ADMIN$, IPC$) as 'Admin Share', another folder share as 'Folder
        ''' Share'. A computer or domain that cannot be read gets a row whose ShareName is "Error: "
        ''' and why, which the report lists. The security pass (blnSecurity, after the shares pass)
        ''' writes to tblShareSecurity only such error rows, under the same names, so that the
        ''' report's join lists them: nothing in the product reads a share's permissions.
        ''' </summary>
        Public Sub GetAllShares(ByVal varComputers As Object, ByVal strUserName As Object, ByVal strPassword As Object, ByVal blnSecurity As Boolean, ByVal blnDomains As Boolean)
            Dim varRows As New List(Of Object())
            For Each varItem As Object In varComputers
                If Trim(varItem & "") = "" Then Continue For
                Dim strDomain As String = IIf(blnDomains, varItem, " ")
                Dim varHosts() As String = {Replace(varItem, "\", "")}
                If blnDomains Then
                    Dim lResult As Integer = New NTFSManagerDataCom.Network().GetServersInDomain(varItem, varHosts)
                    If lResult <> 0 Then
                        ShareError(varRows, strDomain, "", lResult, "Could not enumerate the computers of this domain (netapi32 NetServerEnum, error " & lResult & ")")
                        Continue For
                    End If
                End If
                For Each strHost As String In varHosts
                    Try
                        Dim objShares As NTFSManagerDataCom.PermissionManager.ShareCollection = New NTFSManagerDataCom.PermissionManager().GetHostShares("\\" & strHost)
                        If Not blnSecurity AndAlso objShares.Shares IsNot Nothing Then
                            For Each objShare As NTFSManagerDataCom.PermissionManager.ShareType In objShares.Shares
                                If objShare.Type < 0 Or objShare.Type = NTFSManagerDataCom.NativeConstants.STYPE_DISKTREE Then varRows.Add(New Object() {strDomain, strHost, objShare.Name, IIf(objShare.Type < 0, "Admin Share", "Folder Share"), objShare.Remark, objShare.Path, CStr(objShare.MaxUses)})
                            Next
                        End If
                    Catch ex As Exception
                        ShareError(varRows, strDomain, strHost, Err.Number, "Could not read the shares of this computer (netapi32 NetShareEnum): " & ex.Message)
                    End Try
                Next
            Next
            Dim varFields() As String = If(blnSecurity, {"DomainName", "ServerName", "SecShareName"}, {"DomainName", "ServerName", "ShareName", "ShareType", "Comment", "Path", "MaximumUses"})
            Try
                NTFSManagerCommon.mGlob.AddRows(IsMDB, DBFileName, If(blnSecurity, "tblShareSecurity", "tblShare"), varFields, varRows, If(blnSecurity, rsShareSecurity, rsShareProp))
            Catch ex As Exception
                NTFSManagerCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagerRPT.Resources", "GetAllShares")
            End Try
        End Sub

        Private Shared Sub ShareError(ByVal varRows As List(Of Object()), ByVal strDomain As String, ByVal strHost As String, ByVal lNumber As Integer, ByVal strMessage As String)
            NTFSManagerCommon.mGlob.WriteToLog(lNumber, IIf(strHost = "", strDomain, strHost) & " : " & strMessage, "NTFSSecurityManagerRPT.Resources", "GetAllShares")
            varRows.Add(New Object() {strDomain, strHost, Left("Error: " & strMessage, 255)})
        End Sub
    End Class

    <Runtime.InteropServices.ProgId("NTFSSecurityManagerRPT.ARKStandardReports")>
    Public Class ARKStandardReports
        Public Property WndHandle As Integer
        Public Property ErrorLogFileName As String = ""
        Public Property DBFileName As String = ""

        ''' <summary>
        ''' The domain controller of strDomainName as "\\DC" (empty when none is found).
        ''' </summary>
        Public Sub GetDCName(ByVal strDomainName As String, ByVal strServerName As String, ByRef strDCName As String)
            strDCName = If(NTFSManagerCommon.mGlob.GetPDCName(strDomainName), "")
        End Sub
    End Class

End Namespace
