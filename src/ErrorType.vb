''' <summary>
''' Error severity levels; no member is zero, so an unset value matches none of them.
''' </summary>
Public Enum ErrorType
    Warning = 1
    Ignored = 2
    Fatal = 3
End Enum
