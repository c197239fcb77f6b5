Namespace Forms.Components.MediaTimer
    ''' <summary>
    ''' Each member is a separate single bit: 1, 2, 4 and so on up to 32.
    ''' </summary>
    Public Enum TimeType
        Milliseconds = &H1
        Samples = &H2
        Bytes = &H4
        Smpte = &H8
        Midi = &H10
        Ticks = &H20
    End Enum
End Namespace
