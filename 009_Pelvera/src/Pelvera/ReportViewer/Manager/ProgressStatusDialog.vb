' Shows a progress form while a report is built from one of four data sources. The constructor
' stores the caller's Main instance, a method name and whichever source argument that method
' needs. When the form is first shown, the Shown handler compares the stored name against four
' fixed strings, calls the matching Use* method on Main, then closes the form.
Imports Pelvera.ReportViewer.Manager

Namespace Pelvera.ReportViewer.Manager
Class ProgressStatusDialog

#Region " Private Vaiables "

    Private g_reportManager As Main = Nothing
    Private callingMethodName As String = ""
    Private sourceRecordSet As Object = Nothing
    Private sourceDataTable As DataTable = Nothing
    Private sourceFilePathName As String = ""

    Private m_errorString As String

#End Region

    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Long

#Region " Constructors "
    ''' <summary>
    ''' Only the argument for the chosen source is read: sourceRecordSet for the record-set name,
    ''' sourceFilePathName for the CSV and XML names, and sourceDataTable for the data-table name.
    ''' The others can stay at their defaults.
    ''' </summary>
    Public Sub New(ByVal reportManager As Main, ByVal callingMethodName As String, Optional ByVal sourceRecordSet As Object = Nothing, _
                   Optional ByVal sourceFilePathName As String = "", Optional ByVal sourceDataTable As DataTable = Nothing)
        m_errorString = "Pelvera RVM - ProgressStatusDialog"
        Try
            InitializeComponent()
            g_reportManager = reportManager
            ' Me. is needed here because the parameters have the same names as the fields.
            Me.callingMethodName = callingMethodName
            Me.sourceRecordSet = sourceRecordSet
            Me.sourceFilePathName = sourceFilePathName
            Me.sourceDataTable = sourceDataTable
        Catch ex As Exception
            g_reportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)

        End Try
    End Sub

#End Region

#Region " Form Events "

    Private Sub ProgressStatusDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        ' Forces an immediate repaint so the dialog is drawn before the synchronous Use* call
        ' below holds the UI thread for the whole report build.
        Me.Refresh()
        Try
            ' Name matching ignores case. If no name matches, Close is never
            ' reached and the dialog stays open. ControlBox is False, so the user cannot close it.
            ' The Use* calls log their own errors, so the catch below is reached when a log write
            ' throws; it closes the dialog before its own log call.
            If String.Compare(callingMethodName, "CreateReportUsingRecordSet", True) = 0 Then
                g_reportManager.UseRecordSet(sourceRecordSet)
                Me.Close()
            End If

            ' These are separate If blocks, but the four names differ, so at most one of them
            ' matches.
            If String.Compare(callingMethodName, "CreateReportUsingCsvFile", True) = 0 Then
                g_reportManager.UseCsvFile(sourceFilePathName)
                Me.Close()
            End If

            If String.Compare(callingMethodName, "CreateReportUsingXmlFile", True) = 0 Then
                g_reportManager.UseXmlFile(sourceFilePathName)
                Me.Close()
            End If

            If String.Compare(callingMethodName, "CreateReportUsingDataTable", True) = 0 Then
                g_reportManager.UseDataTable(sourceDataTable)
                Me.Close()
            End If
        Catch ex As Exception
            Me.Close()
            g_reportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
