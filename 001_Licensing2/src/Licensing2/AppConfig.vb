' AppConfig: the licence engine's shared state (owner, product, paths, status) and its calls.
' The engine that reads, decrypts and checks licence data is not here: ProcessLicense and DecodeKey
' hand back nothing, Decrypt gives an empty string and no key, code or date is accepted, so with no
' licence the product stays unlicensed.
Namespace Licensing2
Friend NotInheritable Class AppConfig

    Friend Shared IsLoaded As Boolean
    Friend Shared Owner As String = ""
    Friend Shared Company As String = ""
    Friend Shared Product As String = ""
    Friend Shared LicenseFileName As String = ""
    Friend Shared Mode As LicenseManager.RunMode
    Friend Shared Title As String = ""
    Friend Shared Subtitle As String = ""
    Friend Shared Label As String = ""
    Friend Shared Comment As String = ""
    Friend Shared DataPath As String = ""
    Friend Shared KeyPath As String = ""
    Friend Shared UserKey As String = ""
    Friend Shared OptionFlag As Boolean
    Friend Shared IsRegistered As Boolean
    Friend Shared IsLicensed As Boolean
    Friend Shared LicenseStatus As Short
    Friend Shared AttemptCount As Short
    Friend Shared ActivatedLevel As LicenseManager.LicenseLevel = LicenseManager.LicenseLevel.Unknown

    Friend Shared ReadOnly Property Separator() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared Sub ProcessLicense(ByVal sSource As String, ByVal sCommand As String, ByVal sPath As String, ByVal sArg1 As String, ByVal sArg2 As String, _
                                     ByRef s1 As String, ByRef s2 As String, ByRef s3 As String, ByRef s4 As String, ByRef s5 As String, _
                                     ByRef s6 As String, ByRef s7 As String, ByRef s8 As String, ByRef s9 As String, ByRef iStatus As Short, _
                                     ByRef s10 As String, ByRef s11 As String, ByRef s12 As String, ByRef s13 As String, ByRef s14 As String, _
                                     ByRef s15 As String, ByRef s16 As String, ByRef s17 As String, ByRef s18 As String, ByRef s19 As String, _
                                     ByRef s20 As String, ByRef s21 As String, ByRef s22 As String)
    End Sub

    Friend Shared Sub DecodeKey(ByVal sKey As String, ByVal sContext As String, ByRef iValue As Short, ByRef iFlag1 As Short, ByRef iFlag2 As Short, ByRef lDays As Integer, ByRef lLeft As Integer)
    End Sub

    Friend Shared Function Decrypt(ByVal iMode As Short, ByVal sText As String) As String
        Return ""
    End Function

    Friend Shared Function CheckExpiry(ByVal sExpiryDate As String) As Boolean
        Return False
    End Function

    Friend Shared Function CheckCode(ByVal sCode As String) As Boolean
        Return False
    End Function

End Class
End Namespace
