' Members of mGlob that its other files name but none declares: the tips delegate and the two
' handlers mGlob.vb builds its delegates from; and CheckEval, which reads the licence state from
' 001's Licensing2.LicenseManager into gVssEvalType / gstrLicenseType / gblnEvalExpired.
Partial Public Module mGlob

    Public Delegate Sub ShowTips()

    Private Sub OnTestEvent()
    End Sub

    Private Sub OnShowTips()
    End Sub

    ''' <summary>
    ''' With ShowActivation the activation dialog comes first (About's Activate button). Without a
    ''' valid licence the product runs as an evaluation.
    ''' </summary>
    Public Sub CheckEval(ByVal ShowActivation As Boolean)
        Try
            Dim objLicense As New Licensing2.LicenseManager
            objLicense.SetDataPath(CommonApplicationPath)
            If ShowActivation Then objLicense.ShowActivationDialog()
            gblnEvalExpired = False
            If objLicense.IsValid Then
                gVssEvalType = VSSEvalType.VssEvalTypeFull
            Else
                gVssEvalType = VSSEvalType.VssEvalTypeEval
            End If
            ' The licence kind is read once IsValid has loaded the licence data.
            gstrLicenseType = objLicense.Kind
        Catch ex As Exception
            gVssEvalType = VSSEvalType.VssEvalTypeEval
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckEval")
        End Try
    End Sub

End Module
