' Pairs a name with an object path as two plain settable strings; neither is checked or defaulted,
' so each stays Nothing until assigned.
Namespace Pelvera.DirectoryServices
Public Class RecipientSelectionInfo
    Private m_Name As String

    Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Private m_Path As String

    Property ObjectPath() As String
        Get
            Return m_Path
        End Get
        Set(ByVal Value As String)
            m_Path = Value
        End Set
    End Property

End Class
End Namespace
