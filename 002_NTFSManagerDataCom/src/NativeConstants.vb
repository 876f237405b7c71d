' NativeConstants: Win32 values the share collection compares against (lmshare.h); no part declared them.
Public NotInheritable Class NativeConstants
    ''' <summary>Share type of a disk drive (STYPE_DISKTREE).</summary>
    Public Const STYPE_DISKTREE As Integer = 0
End Class
