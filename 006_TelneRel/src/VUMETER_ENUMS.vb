''' <summary>
''' Each enum in this file defaults to its zero member: Mono, Block or Blend.
''' </summary>
Public Enum ENUM_VUMETER_TYPE
    Mono = 0
    Stereo = 1
End Enum
Public Enum ENUM_VUMETER_STYLE
    Block = 0
    Solid = 1
End Enum
Public Enum ENUM_VUMETER_COLOR_STYLE
    Blend = 0
    Normal = 1
End Enum
