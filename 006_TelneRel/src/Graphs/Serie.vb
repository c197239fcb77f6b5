Namespace Graphs
    ''' <summary>One series of values drawn by an IGraph.</summary>
    Public Class Serie
    End Class
End Namespace
