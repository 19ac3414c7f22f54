Public Enum LimlFormatVersion
    v7 = 0 'earliest version supported
    ''' <summary>
    ''' v8 is 1; a newer format goes after it with a larger value.
    ''' </summary>
    v8
End Enum
