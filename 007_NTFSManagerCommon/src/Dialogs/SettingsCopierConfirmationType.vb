Namespace Dialogs
''' <summary>
''' Choices offered by the settings copier confirmation dialog
''' </summary>
''' <remarks></remarks>
Public Enum SettingsCopierConfirmationType As Integer
    ''' <summary>
    ''' LeaveAsIs is zero, so it is the value an unset variable of this type holds.
    ''' </summary>
    LeaveAsIs = 0
    CopySettings = 1
    MoveSettings = 2
End Enum
End Namespace
