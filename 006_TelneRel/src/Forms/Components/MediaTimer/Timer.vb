Namespace Forms.Components.MediaTimer
    ''' <summary>Information about the timer device.</summary>
    Public Structure TimerCaps
        ''' <summary>Minimum supported period in milliseconds.</summary>
        Public periodMin As Integer
        ''' <summary>Maximum supported period in milliseconds.</summary>
        Public periodMax As Integer
    End Structure

    ''' <summary>
    ''' The values are fixed explicitly, so a cast to Integer passes them through unchanged.
    ''' Renumbering them changes what callers receive.
    ''' </summary>
    Public Enum TimerMode
        ''' <summary>The timer will expire once, then be removed from memory.</summary>
        OneShot = &H0

        ''' <summary>The timer will expire repeatedly until it is destroyed.</summary>
        Periodic = &H1
    End Enum
End Namespace
