Namespace Forms.Components.MediaTimer
    ''' <summary>Base interface for devices that emit notifications when their DMA buffers become available to the application.</summary>
    Public Interface IDevice
        Inherits IDisposable

        ''' <summary>Raised when the device has completed using the resource and presented it to the application.
        ''' This event must be raised on the same thread that invoked the constructor.</summary>
        Event BufferFinished As EventHandler(Of BufferFinishedEventArgs)

        ''' <summary>Closes the device.
        ''' Once closed the device is no longer accessible by the application, but may be re-opened by other processes.
        ''' Any resources that remain in the queue when the device is closed will be returned to the application.</summary>
        Sub Close()

        ''' <summary>Recovers resources that have been queued for drivers to process,
        ''' returns them to the application and empties the queue.</summary>
        Sub Reset()

        ''' <summary>The unmanaged resource which refers to the opened device.
        ''' When <see cref="Close"/> is called or Dispose is invoked this resource is freed.</summary>
        ReadOnly Property Handle() As Integer

        ''' <summary>
        ''' ISynchronizeInvoke target, such as a Windows Forms control, through which calls can be
        ''' marshalled to the thread that owns it. BufferFinished must be raised on the constructing
        ''' thread, and this property offers a route to that thread.
        ''' </summary>
        Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
    End Interface
End Namespace
