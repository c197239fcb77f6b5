Namespace Forms.Controls.Grid.Columns
    ''' <summary>
    ''' Implicit values 0, 1, 2 follow declaration order, so reordering changes any stored numbers.
    ''' </summary>
    Public Enum ENUM_MASKTYPE
        Normal
        Duration
        Position
    End Enum
End Namespace
