Imports TelneRel.Functions.Drawing
Imports System.Drawing.Drawing2D
Namespace Functions.Drawing
''' <summary>
''' Implicit values start at 0, so an unset field reads as Normal.
''' </summary>
Public Enum ENUM_STYLE
    Normal
    Halo
End Enum
End Namespace
