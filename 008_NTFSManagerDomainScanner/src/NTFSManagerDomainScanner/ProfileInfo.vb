' Holds a scan profile's name, type and a dirty flag as a plain object that COM clients can create
' through its ProgId. Changing ProfileName or ProfileType does not set IsDirty; callers set that
' flag themselves when they edit a profile.
Option Strict On
Imports System.Runtime.InteropServices
Namespace NTFSManagerDomainScanner
<ProgId("ProfileInfo_NET.ProfileInfo")> Public Class ProfileInfo

    Private mstrProfileName As String
    Private mProfileType As ScanProfile.ScanProfileTypeEnum
    Private mlngProfileID As Integer
    Private mblnIsDirty As Boolean

    Public Property ProfileName() As String
        Get
            ProfileName = mstrProfileName
        End Get
        Set(ByVal Value As String)
            mstrProfileName = Value
        End Set
    End Property

    Public Property ProfileType() As ScanProfile.ScanProfileTypeEnum
        Get
            ProfileType = mProfileType
        End Get

        Set(ByVal Value As ScanProfile.ScanProfileTypeEnum)
            mProfileType = Value
        End Set
    End Property

    ''' <summary>
    ''' A flag stored only through this setter; nothing in the class sets or clears it on its own.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            IsDirty = mblnIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mblnIsDirty = Value
        End Set
    End Property

End Class
End Namespace
