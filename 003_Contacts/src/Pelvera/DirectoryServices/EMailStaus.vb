' Outcome codes for a mail operation; Success is zero, None negative.
Namespace Pelvera.DirectoryServices
    Public Enum EMailStaus
        Failure = 1
        Success = 0
        None = -1
        OK = 2
        Cancel = 3
    End Enum


End Namespace
