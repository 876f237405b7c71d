' LicenseInfo: the licence file's paths and the product's hidden captions. The captions and file
' names are kept from the reader and give empty strings; the calls to the licence engine, which is
' not here, hand back nothing.
Namespace Licensing2
Friend NotInheritable Class LicenseInfo

    Friend Shared hl As String = ""
    Friend Shared hn As String = ""
    Friend Shared ho As String = ""
    Friend Shared hp As Boolean

    Friend Shared ReadOnly Property hs() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property ht() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property hr() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property A() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property b() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property ProductId() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property Title() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property Copyright() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared ReadOnly Property CustomerCode() As String
        Get
            Return ""
        End Get
    End Property

    Friend Shared Sub RetrieveAppTitleStrings(ByVal sCompany As String, ByRef sRegNumber As String, ByRef sFilePath As String, ByRef sSecondFilePath As String, ByRef sKey As String, ByRef iVersion As Integer, ByRef sProduct As String, ByRef sNumber As String, ByRef sName As String)
    End Sub

    Friend Shared Sub id(ByVal hWnd As Integer, ByVal sKey As String, ByVal sAck As String, ByVal sFile As String, ByRef sPath As String, ByVal iMode As Short)
    End Sub

End Class
End Namespace
