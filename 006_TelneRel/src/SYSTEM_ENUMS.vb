Public Enum ENUM_DISK_DATA
    ReadAndWrite = 0
    Read = 1
    Write = 2
End Enum

Public Enum ENUM_MEASURE_UNIT
    B = 0
    KB = 1
    MB = 2
    GB = 3
    TB = 4
End Enum

Public Enum ENUM_NET_DATA
    ReceivedAndSent = 0
    Received = 1
    Sent = 2
End Enum

''' <summary>
''' Special is the sign bit, so any Integer value that includes it is negative, for example Disk
''' Or Special.
''' </summary>
<Flags()> _
Public Enum ShareType
    Disk = 0
    Printer = 1
    Device = 2
    IPC = 3
    Special = &H80000000
End Enum
