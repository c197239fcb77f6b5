Namespace API.Enumerations
    ''' <summary>
    ''' Flags for the Windows ExitWindowsEx call. Combine one action (LogOff is 0, the default) with
    ''' Force or ForceIfHung where needed.
    ''' </summary>
    <Flags()> _
    Public Enum ExitWindows As UInteger
        LogOff = &H0UI
        ShutDown = &H1UI
        Reboot = &H2UI
        PowerOff = &H8UI
        RestartApps = &H40UI
        Force = &H4UI
        ForceIfHung = &H10UI
    End Enum

    ''' <summary>
    ''' LargeIcon is 0, so it applies whenever SmallIcon is not set.
    ''' </summary>
    Public Enum IconFlags
        Icon = &H100
        LinkOverlay = &H8000
        Selected = &H10000
        LargeIcon = &H0
        SmallIcon = &H1
        OpenIcon = &H2
        ShellIconSize = &H4
    End Enum

    ''' <summary>
    ''' A reason combines one Major value, one Minor value and optional Flag bits. For example,
    ''' MajorHardware Or MinorDisk Or FlagPlanned = &amp;H80010007. MajorOther and MinorOther are 0,
    ''' so they add nothing.
    ''' </summary>
    <Flags()> _
    Public Enum ShutdownReason As UInteger
        MajorApplication = &H40000UI
        MajorHardware = &H10000UI
        MajorLegacyApi = &H70000UI
        MajorOperatingSystem = &H20000UI
        MajorOther = &H0UI
        MajorPower = &H60000UI
        MajorSoftware = &H30000UI
        MajorSystem = &H50000UI
        MinorBlueScreen = &HFUI
        MinorCordUnplugged = &HBUI
        MinorDisk = &H7UI
        MinorEnvironment = &HCUI
        MinorHardwareDriver = &HDUI
        MinorHotfix = &H11UI
        MinorHung = &H5UI
        MinorInstallation = &H2UI
        MinorMaintenance = &H1UI
        MinorMMC = &H19UI
        MinorNetworkConnectivity = &H14UI
        MinorNetworkCard = &H9UI
        MinorOther = &H0UI
        MinorOtherDriver = &HEUI
        MinorPowerSupply = &HAUI
        MinorProcessor = &H8UI
        MinorReconfig = &H4UI
        MinorSecurity = &H13UI
        MinorSecurityFix = &H12UI
        MinorSecurityFixUninstall = &H18UI
        MinorServicePack = &H10UI
        MinorServicePackUninstall = &H16UI
        MinorTermSrv = &H20UI
        MinorUnstable = &H6UI
        MinorUpgrade = &H3UI
        MinorWMI = &H15UI
        FlagUserDefined = &H40000000UI
        FlagPlanned = &H80000000UI
    End Enum
End Namespace
