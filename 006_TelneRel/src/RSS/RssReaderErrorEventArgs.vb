Namespace RSS
    ''' <summary>Arguments of a feed-reader error event: the exception that stopped the read.</summary>
    Public Class RssReaderErrorEventArgs
        Inherits EventArgs

        Public Sub New(ByVal ex As Exception)
            Me.Exception = ex
        End Sub

        Public ReadOnly Property Exception As Exception
    End Class
End Namespace
