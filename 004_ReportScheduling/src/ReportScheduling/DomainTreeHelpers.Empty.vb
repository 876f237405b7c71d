Namespace ReportScheduling
Partial Module DomainTreeHelpers

End Module
End Namespace
