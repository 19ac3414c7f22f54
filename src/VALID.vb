''' <summary>
''' Status levels from NULL 0 to NOTALLOWED 4; NULL is an unset field's default.
''' </summary>
Public Enum VALID
    NULL = 0
    REQD = 1
    USEFUL = 2
    IGNORED = 3
    NOTALLOWED = 4
End Enum
