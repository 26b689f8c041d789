''' <summary>
''' Per-symbol feed states. Online is 0, the default value.
''' </summary>
Public Enum SymbolStatus
    Online
    Invalid
    Rejected
    Offline
    Unavailable
End Enum
