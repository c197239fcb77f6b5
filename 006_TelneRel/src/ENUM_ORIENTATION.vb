''' <summary>
''' Horizontal is the zero value, so unset fields default to it.
''' </summary>
Public Enum ENUM_ORIENTATION
    Horizontal
    Vertical
End Enum
