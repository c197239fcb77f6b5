Namespace MP3
    ''' <summary>
    ''' Byte-backed, so each value fits in one byte. Members run contiguously from 0 to 6.
    ''' </summary>
    Public Enum FrameTypes As Byte
        Title = 0
        Artist = 1
        Album = 2
        Year = 3
        Track = 4
        Comment = 5
        Genre = 6
    End Enum
End Namespace
