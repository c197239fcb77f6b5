Imports System.Drawing.Drawing2D
Imports System
Imports System.Drawing
Imports System.Xml.XPath
Imports System.Windows.Forms
Namespace Functions.Drawing
''' <summary>
''' Implicit values run 0 to 7 in declaration order, so an unset field reads as Horizontal.
''' </summary>
Public Enum ENUM_COLOR_DIRECTION
    Horizontal
    Vertical
    ForwardDiagonal
    BackwardDiagonal
    Ellipse
    Rectangle
    Triangle
    Star
End Enum
End Namespace
