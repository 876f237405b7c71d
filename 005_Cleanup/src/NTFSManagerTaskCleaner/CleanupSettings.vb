' Holds four Boolean choices, each False until set: three kinds of cleanup and product
' uninstallation.
Option Explicit On
Option Strict On

Namespace NTFSManagerTaskCleaner
Public Class CleanupSettings

    Public CleanupScheduleTasks As Boolean = False
    Public CleanupStoredProfiles As Boolean = False
    Public CleanupWorkerFiles As Boolean = False
    Public UninstallProduct As Boolean = False

End Class
End Namespace
