' ComparisonInputs: what the archive comparison wizard hands to frmComparison -- the reference
' archive, the archives compared with it, the reports to compare and the export folder.
' Written from its callers (frmArchiveComparisonwizard, frmComparison); it stood nowhere.
Namespace NTFSMANAGER
Public Class ComparisonInputs
    Public Property ReferenceArchive As String = String.Empty
    Public Property CompareArchive As New List(Of String)
    Public Property Absolutereports As New List(Of String)
    Public Property Exportpath As String = String.Empty
End Class
End Namespace
