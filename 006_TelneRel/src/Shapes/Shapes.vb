' Declares drawing and translation contracts for shapes, plus enums giving an arrowhead's position
' and pointing direction.
Namespace Shapes
  Public Interface IShape
    Sub Draw(ByRef g As System.Drawing.Graphics, ByVal c As System.Drawing.Color)
  End Interface
  Public Interface ITransform
    Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
  End Interface
  Public Enum ENUM_ARROW_POSITION
    Start = 0
    [End] = 1
  End Enum
  Public Enum Enum_Arrow_Direction
    Left = 0
    Right = 1
  End Enum

End Namespace
