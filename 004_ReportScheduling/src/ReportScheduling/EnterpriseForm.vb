' Declares the designer half of a Windows Forms dialog with tree views, option buttons, a
' scan-profile combo box, OK, Cancel and Apply To buttons, help text constants and private flags
' for load and selection state. The constructor first records the new instance in a shared list of
' weak references and only then builds the controls through InitializeComponent. Dispose releases
' the component container only when Disposing is true, and always hands the call on to the base
' form.
Imports System.Runtime.InteropServices
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.Common
Imports System.Management

Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdEditProfile As System.Windows.Forms.Button
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
    Public WithEvents cmdNewProfile As System.Windows.Forms.Button
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdApplyTo As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents FraSeparator As System.Windows.Forms.GroupBox
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents tvwApplyToReports As System.Windows.Forms.TreeView
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents info As System.Windows.Forms.ToolTip

    Private Const MainFormKey As String = "NTFSMANAGER-Main-frmEnterprise"
    Private Const HelpApplyTo As String = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
    Private Const HelpDomainScan As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
    Private Const HelpSelectServer As String = "Select a server to view available users and groups."
    Private Const HelpSelectServerShares As String = "Select one or more servers to view available shared folders."
    Private _isLoaded As Boolean
    Private _isLoadingHosts As Boolean

    Private _checkedNodeCount As Short
    Private _domainNodeSelected As Boolean
    Private _anySelected As Boolean

    Public gobjReportInfo As NTFSMANAGER.SearchInfo
    Private _allowDomainSelection As Boolean
    Private _fillUnchecked As Boolean
    Private _hostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum
    Private _hostInputValue As String
    Private _hostInputInfo As NTFSManagerCommon.ScanProfileTypeEnum

    ''' <summary>
    ''' One list is shared by every instance and guarded by SyncLock in TrackInstance; holding weak
    ''' references lets tracked forms still be garbage collected.
    ''' </summary>
    Private Shared _trackedInstances As New List(Of WeakReference)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Shared Sub TrackInstance(ByVal instance As Object)
        With _trackedInstances
            SyncLock _trackedInstances
                ' Compaction runs only when the next Add would make the list grow. Example: Count
                ' 4 and Capacity 4 with entries alive, dead, alive, dead. The live entries move to
                ' slots 0 and 1, i ends at 2, RemoveRange(2, 2) drops the tail, and Capacity
                ' shrinks to 2.
                If (_trackedInstances.Count = _trackedInstances.Capacity) Then
                    ' Both start at 0. i is the next write slot and j the read slot, so live
                    ' references keep their relative order.
                    Dim i As Integer = Nothing, j As Integer = Nothing
                    For j = 0 To _trackedInstances.Count - 1
                        Dim reference As WeakReference = _trackedInstances(j)
                        If reference.IsAlive Then
                            If (j <> i) Then
                                _trackedInstances(i) = _trackedInstances(j)
                            End If
                            i += 1
                        End If
                    Next
                    _trackedInstances.RemoveRange(i, _trackedInstances.Count - i)
                    ' Trimming capacity to the live count means this Add grows the list again. The
                    ' next compaction happens once that new capacity is full.
                    _trackedInstances.Capacity = _trackedInstances.Count
                End If
                .Add(New WeakReference(instance))
            End SyncLock
        End With
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The instance is registered before InitializeComponent, so it stays tracked even if
        ' control setup throws.
        TrackInstance(Me)
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' With Disposing false the container is left alone and only the base class disposes.
        If Disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
