' The product's report component NTFSSecurityManagerRPT, written from its callers: Resources
' (Reports.CollectSharedPermissions, the folder permission reports it does not hand to 002's
' BuiltinReports, i.e. Report213) and ARKStandardReports (002 BuiltinReports and frmApplyCAP, the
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
