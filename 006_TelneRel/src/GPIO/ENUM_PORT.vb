Namespace GPIO
    ''' <summary>
    ''' Ports map to 0, 1, 2 and can be used directly as zero-based indices.
    ''' </summary>
    Public Enum ENUM_PORT
        A = 0
        B = 1
        C = 2
    End Enum
End Namespace
