Imports System
Imports System.Drawing
Namespace Graphs
Public Interface IGraph
    Sub Draw(ByVal dValue As Double, ByVal iIndex As Integer)
    Sub Draw(ByVal dValue As Double)
    ''' <summary>
    ''' Graphics is passed ByRef, so an implementation may replace the caller's Graphics object.
    ''' </summary>
    Sub Resize(ByRef g As Graphics, ByVal sNewSize As Size)
    Sub Reset()
    Sub Reset(ByVal sSeries() As Serie)
    Property AxisX() As Axis
    Property AxisY() As Axis
End Interface
End Namespace
