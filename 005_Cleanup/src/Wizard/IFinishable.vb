' Declares one Finish call for objects the wizard can finish.
Namespace Wizard
Friend Interface IFinishable
    Sub Finish()
End Interface
End Namespace
