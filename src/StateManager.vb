Namespace StateManager
    ''' <summary>
    ''' The four statuses of a monitor of clsOS_Performance: not evaluated yet, normal, warning, error.
    ''' </summary>
    Public Enum StateMachine
        SM_STATE_NORMAL = -1
        SM_STATE_INFORMATIONAL = 0
        SM_STATE_WARNING = 1
        SM_STATE_ERROR = 2
    End Enum
End Namespace
