Namespace Forms.Components.MediaTimer
    ''' <summary>Arguments of IDevice.BufferFinished: a device has handed a buffer back to the application.</summary>
    Public Class BufferFinishedEventArgs
        Inherits EventArgs
    End Class
End Namespace
