' Validates a customer's license and registers it by passing customer name and code to
' AppConfig.ProcessLicense against the license location held in LicenseInfo, then reads the values
' that call fills in. SetBasePath builds that location and must run before any ProcessLicense
' call; CheckCode runs it again from the stored base path. The messageSuffix field is shared
' state: the helpers set or clear it on exit, and ShowMessage appends it to the dialog text. The
' error handlers turn any runtime error into a neutral result (4, False or "") instead of letting
' it propagate.
Namespace Licensing2
Public Class DataHandler

    Private messageSuffix As String

#Region "  Validate license ----------------------------------------------------------"
    '-------------------------------------------------------------------------------------------------------------------
    'validate license  
    '--------------------------------------------------------------------------------------------------------------------
    Public Function CheckCode(ByVal customerName As String, ByVal licenseCode As String) As Short

        SetBasePath(LicenseInfo.hl)

        On Error GoTo cf_Error

        ' Default result, returned on error, on an empty license code, or when no level below
        ' matches.
        CheckCode = 4

        Dim licenseLevel As String = ""
        Dim softwarePassword As String
        Dim licenseStatus As String
        Dim licensedCustomer As String = ""

        licenseStatus = ""
        softwarePassword = ""


        ' Only licenseLevel, licensedCustomer, softwarePassword and licenseStatus are read after
        ' this call, so the checks below depend on ProcessLicense filling them in.
        AppConfig.ProcessLicense(StringTable.Π(), StringTable.Ο(), LicenseInfo.ho, customerName, licenseCode, "", licenseLevel, licensedCustomer, "", softwarePassword, _
                       "", licenseStatus, "", "", 0, "", "", "", "", "", _
                       "", "", "", "", "", "", "", "")



        ' The checks run in a fixed order: empty status gives 4, a missing or different customer
        ' gives 5, and a missing or wrong password gives 6. These come before the trial and level
        ' tests.
        If licenseStatus = "" Then
            Return 4
        End If


        If licensedCustomer = "" Then ' missing license file
            Return 5
        End If

        'customer name
        If customerName <> licensedCustomer Then
            Return 5
        End If

        'software password
        If softwarePassword = "" Then ' missing license file
            Return 6
        End If

        Dim tmpArr As Object
        ' For example, a code "ABC<sep>XYZ" gives tmpArr(0) = "ABC", which must equal the stored
        ' password. Splitting an empty code yields an array with UBound -1, which returns 4.
        tmpArr = Split(licenseCode, StringTable.Ъ())

        If UBound(tmpArr) < 0 Then

            Return CheckCode

        End If

        If tmpArr(0) <> softwarePassword Then
            Return 6
        End If

        If licenseStatus = StringTable.Υ() Or licenseStatus = StringTable.Φ() Then
            Return 2 ' - TRIAL
        End If

        ' The level comparison ignores case because it lowercases the level first. An unmatched
        ' level falls through to cf_Exit and returns 4.
        If LCase(licenseLevel) = StringTable.φ() Then
            Return 0
        ElseIf LCase(licenseLevel) = StringTable.ό() Then
            Return 1
        ElseIf LCase(licenseLevel) = StringTable.ώ() Then
            Return 2
        End If

cf_Exit:
        Exit Function

cf_Error:
        If Err.Number > 0 Then Return 4
    End Function


    Public Function TryConnect(ByVal customerName As String, ByVal licenseCode As String) As Boolean

        On Error GoTo cf_Error


        ' The value of this environment variable goes in the same argument slot that ReadValue
        ' uses to receive its value.
        Dim prvUserName As String = Environ(StringTable.Ш())


        AppConfig.ProcessLicense(StringTable.Π(), StringTable.τ(), LicenseInfo.ho, customerName, licenseCode, "", "", "", "", "", _
                       "", "", "", "", 0, "", "", "", "", "", _
                       "", prvUserName, "", "", "", "", "", "")


        AppConfig.ProcessLicense(StringTable.Π(), StringTable.χ(), LicenseInfo.ho, customerName, licenseCode, StringTable.ψ(), StringTable.ύ(), "", "", "", _
                       "", "", "", "", 0, "", "", "", "", "", _
                       "", "", "", "", "", "", "", "")

' The success path also flows into this label; when Err.Number is 0 it returns True.
cf_Error:
        messageSuffix = ""
        If Err.Number > 0 Then
            ShowMessage(StringTable.η(), StringTable.Щ(), MsgBoxStyle.Critical)
            Return False
        End If
        Return True

    End Function

    Private Function MapCharacters(ByVal text As String) As Object
        On Error GoTo Error_
        Dim index As Short
        Dim result As String = ""

        For index = 1 To Len(text)
            ' Each character is lowercased and then matched against groups of strings, and each
            ' group adds one output string. Characters that match no group are dropped, so the
            ' result can be shorter than the input.
            Select Case LCase(Mid(text, index, 1))
                Case StringTable.І(), StringTable.Ў(), StringTable.Џ()
                    result = result & StringTable.ο()

                Case StringTable.Ї(), StringTable.А(), StringTable.Ѕ()
                    result = result & StringTable.Б()

                Case StringTable.Ј(), StringTable.Ѓ(), StringTable.В()
                    result = result & StringTable.Г()

                Case StringTable.Ћ(), StringTable.Д(), StringTable.Е()
                    result = result & StringTable.Ж()

                Case StringTable.Ђ(), StringTable.З(), StringTable.Є()
                    result = result & StringTable.И()

                Case StringTable.Љ(), StringTable.Й(), StringTable.К()
                    result = result & StringTable.Л()

                Case StringTable.Њ(), StringTable.М()
                    result = result & StringTable.Н()

                Case StringTable.О(), StringTable.П()
                    result = result & StringTable.Р()

                Case StringTable.С(), StringTable.Т()
                    result = result & StringTable.У()

                Case StringTable.Ф(), StringTable.Ч()
                    result = result & StringTable.Ц()
            End Select
        Next

        MapCharacters = result

Error_:
        ' This also runs on success, so messageSuffix is always left set after a call.
        messageSuffix = StringTable.GetString7980Len48()
        If Err.Number > 0 Then Return ""
    End Function


    Private Function ComputeCode(ByVal text As String) As String

        Dim sample As String
        Dim mapped As Object
        Dim index As Short
        Dim digits As String
        Dim codes As String

        ' Takes characters 1, 3, 5, 7 and 9; a shorter text gives a shorter sample.
        sample = Mid(text, 1, 1) & Mid(text, 3, 1) & Mid(text, 5, 1) & Mid(text, 7, 1) & Mid(text, 9, 1)

        mapped = MapCharacters(sample)

        On Error GoTo cf_Error
        digits = ""
        codes = ""

        For index = 1 To Len(CStr(mapped))
            ' CShort raises an error on a mapped character that is not a digit, which sends
            ' control to cf_Error and returns "".
            Select Case CShort(Mid(CStr(mapped), index, 1))
                Case 0 : digits = digits & StringTable.Ђ()
                Case 1 : digits = digits & StringTable.Ѓ()
                Case 2 : digits = digits & StringTable.Є()
                Case 3 : digits = digits & StringTable.Ѕ()
                Case 4 : digits = digits & StringTable.І()
                Case 5 : digits = digits & StringTable.Ї()
                Case 6 : digits = digits & StringTable.Ј()
                Case 7 : digits = digits & StringTable.Љ()
                Case 8 : digits = digits & StringTable.Њ()
                Case 9 : digits = digits & StringTable.Ћ()
            End Select
        Next

        For index = 1 To Len(digits)
            ' Appends the decimal character code of each uppercased character, e.g. "ABC" gives
            ' "656667".
            codes = codes & Asc(UCase(Mid(digits, index, 1)))
        Next


        ' Moves the last digit to the front and drops the first: "656667" becomes "7" & "5666" =
        ' "75666". If codes has fewer than 2 digits, the length passed to Mid is negative and the
        ' call errors, so the result is "".
        ComputeCode = Right(codes, 1) & Mid(codes, 2, Len(codes) - 2)

cf_Error:
        messageSuffix = StringTable.Ќ()
        If Err.Number > 0 Then Return ""
    End Function


    Function ReadValue(ByVal customerName As String, ByVal licenseCode As String) As String
        On Error GoTo cf_Error
        Dim value As String
        value = ""

        ' Argument 22 receives the value that is returned. If ProcessLicense raises an error, the
        ' result is "".
        AppConfig.ProcessLicense(StringTable.Π(), StringTable.Ο(), LicenseInfo.ho, customerName, licenseCode, "", "", "", "", "", _
                       "", "", "", "", 0, "", "", "", "", "", _
                       "", value, "", "", "", "", "", "")


cf_Error:
        messageSuffix = ""
        If Err.Number > 0 Then Return ""
        Return value

    End Function

    Private Function ShowMessage(ByVal a As String, Optional ByRef b As String = "", Optional ByRef c As MsgBoxStyle = vbOKOnly) As Short
        ' The suffix is prefixed in place, so a second call before it is reset adds the prefix
        ' again.
        If Len(messageSuffix) > 0 Then messageSuffix = StringTable.Ё() + messageSuffix

        Dim g As Short
        If IsNothing(c) And IsNothing(b) Then
            g = MsgBox(a & messageSuffix, , )
        ElseIf IsNothing(c) And (Not IsNothing(b)) Then
            g = MsgBox(a & messageSuffix, , b)
        ElseIf (Not IsNothing(c)) And IsNothing(b) Then
            g = MsgBox(a & messageSuffix, c, )
        Else
            g = MsgBox(a & messageSuffix, c, b)
        End If

        ShowMessage = g

    End Function


    Public Sub SetBasePath(ByVal basePath As String)
        ' An empty path is ignored, which leaves the existing locations unchanged.
        If basePath = "" Then Return
        ' Inserts a separator only when basePath lacks a trailing one, so ho and hn never get a
        ' doubled separator.
        If Right(basePath, 1) <> StringTable.Ϋ() Then
            LicenseInfo.ho = basePath & StringTable.Ϋ() & LicenseInfo.hs
            LicenseInfo.hn = basePath & StringTable.Ϋ() & LicenseInfo.ht
        Else
            LicenseInfo.ho = basePath & LicenseInfo.hs
            LicenseInfo.hn = basePath & LicenseInfo.ht
        End If
        LicenseInfo.hl = basePath

    End Sub
#End Region

End Class
End Namespace
