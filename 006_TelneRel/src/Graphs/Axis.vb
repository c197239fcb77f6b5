Namespace Graphs
    ''' <summary>An axis of an IGraph.</summary>
    Public Class Axis
    End Class
End Namespace
