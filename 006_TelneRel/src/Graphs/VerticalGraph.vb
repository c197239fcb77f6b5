Imports System
Imports TelneRel.Graphs
Namespace Graphs
''' <summary>
''' Implicit values start at 0, so an unset field reads as Round.
''' </summary>
Public Enum ENUM_SERIE_VALUE_SHAPE
    Round
    Square
    Cross
End Enum

Public Enum ENUM_UNIT_DIRECTION
    Horizontal
    Vertical
End Enum
End Namespace
