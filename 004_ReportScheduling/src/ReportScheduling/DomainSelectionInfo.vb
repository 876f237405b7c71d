' Written for the build: the result object the evaluation domain-selection dialogs
' (DomainSelectionForm, DomainSelectionForm2) fill in, with the two members they set.
Namespace ReportScheduling
''' <summary>
''' The domain chosen for evaluation and whether the dialog was cancelled.
''' </summary>
Friend Class DomainSelectionInfo
    Public Property DomainName As String = ""
    Public Property IsDialogCanceled As Boolean
End Class
End Namespace
