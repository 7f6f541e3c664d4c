''' <summary>Result of the XDA writer.</summary>
Public Enum ExitStates
    Normal
    [Error]
End Enum
