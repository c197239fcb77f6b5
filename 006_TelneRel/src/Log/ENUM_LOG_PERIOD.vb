Namespace Log
    ''' <summary>
    ''' None is 4, not 0, so an unset field means Instantly.
    ''' </summary>
    Public Enum ENUM_LOG_PERIOD
        Instantly = 0
        Daily = 1
        Monthly = 2
        Yearly = 3
        None = 4
    End Enum
End Namespace
