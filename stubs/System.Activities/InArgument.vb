' Stands in for System.Activities.InArgument(Of T) of Windows Workflow Foundation, which Mono does not ship:
' frmApplyCAP declares a property of this type and never reads or sets it.
Namespace System.Activities

    Public NotInheritable Class InArgument(Of T)
    End Class

End Namespace
