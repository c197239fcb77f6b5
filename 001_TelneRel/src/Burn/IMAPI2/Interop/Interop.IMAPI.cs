/*
 * Managed declarations of the IMAPI2 COM event sinks for disc writing, erasing, raw and
 * track-at-once recording, recorder arrival and removal, and file system image building and
 * import. COM invokes each sink method by its DispId through IDispatch. The _Event interfaces use
 * ComEventInterface to pair a sink with an event provider class, letting .NET code subscribe with
 * ordinary += events. The StdCall delegates fix the handler signatures those events carry.
 */
namespace TelneRel.Burn.IMAPI2.Interop {
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    public enum BURN_MEDIA_TASK {
        BURN_MEDIA_TASK_FILE_SYSTEM,
        BURN_MEDIA_TASK_WRITING
    }
    
    /// <summary>
    /// These flags declare the interface automation-compatible, dispatchable and closed to added
    /// members.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("2735413C-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DDiscFormat2DataEvents {
        /// <summary>
        /// COM calls this method by DispId 0x200, not by name, so the number must stay as declared
        /// for progress to arrive.
        /// </summary>
        [DispId(0x200)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [In(), MarshalAs(UnmanagedType.IDispatch)] object progress);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("2735413A-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DDiscFormat2EraseEvents {
        /// <summary>
        /// Unlike the write sinks, erase progress arrives as two integers, elapsed and estimated
        /// total seconds, rather than a progress object.
        /// </summary>
        [DispId(0x200)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [In()] int elapsedSeconds, [In()] int estimatedTotalSeconds);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("27354142-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DDiscFormat2RawCDEvents {
        [DispId(0x200)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [In(), MarshalAs(UnmanagedType.IDispatch)] object progress);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("2735413F-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DDiscFormat2TrackAtOnceEvents {
        [DispId(0x200)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [In(), MarshalAs(UnmanagedType.IDispatch)] object progress);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("27354131-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DDiscMaster2Events {
        /// <summary>
        /// The recorder's unique id comes as a BSTR, and added and removed are told apart by DispId
        /// 0x100 versus 0x101.
        /// </summary>
        [DispId(0x100)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NotifyDeviceAdded([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [MarshalAs(UnmanagedType.BStr)] string uniqueId);
        [DispId(0x101)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NotifyDeviceRemoved([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [MarshalAs(UnmanagedType.BStr)] string uniqueId);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("2C941FDF-975B-59BE-A960-9A2A262853A5")]
    [ComImport()]
    public interface DFileSystemImageEvents {
        /// <summary>
        /// Reports the file being added and the sector counts. Percent done is copiedSectors over
        /// totalSectors, so 250 of 1000 is 25 percent.
        /// </summary>
        [DispId(0x100)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [MarshalAs(UnmanagedType.BStr)] string currentFile, [In()] int copiedSectors, [In()] int totalSectors);
    }
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("D25C30F9-4087-4366-9E24-E55BE286424B")]
    [ComImport()]
    public interface DFileSystemImageImportEvents {
        /// <summary>
        /// Import progress counts directory and file items separately and names the file system
        /// being imported.
        /// </summary>
        [DispId(0x101)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UpdateImport([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, FsiFileSystems fileSystem, [MarshalAs(UnmanagedType.BStr)] string currentItem, int importedDirectoryItems, int totalDirectoryItems, int importedFileItems, int totalFileItems);
    }
    
    /// <summary>
    /// Hidden from type library browsers. The attribute ties UpdateImport to the
    /// DFileSystemImageImportEvents sink and to the provider class that connects to the COM
    /// connection point when handlers are added.
    /// </summary>
    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComEventInterface(typeof(DFileSystemImageImportEvents), typeof(DFileSystemImageImport_EventProvider))]
    public interface DFileSystemImageImport_Event {
        
        event DFileSystemImageImport_EventHandler UpdateImport;
    }
    
    [ComVisible(false)]
    [ComEventInterface(typeof(DFileSystemImageEvents), typeof(DFileSystemImage_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface DFileSystemImage_Event {
        
        event DFileSystemImage_EventHandler Update;
    }

    /// <summary>
    /// These delegates mirror the sink methods' parameters one to one, so a provider can forward
    /// each COM call to the handlers unchanged.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.StdCall)]
    public delegate void DFileSystemImage_EventHandler([In()] [MarshalAs(UnmanagedType.IDispatch)] object sender, string currentFile, int copiedSectors, int totalSectors);
    [UnmanagedFunctionPointer(CallingConvention.StdCall)]
    public delegate void DFileSystemImageImport_EventHandler([In()] [MarshalAs(UnmanagedType.IDispatch)] object sender, FsiFileSystems fileSystem, string currentItem, int importedDirectoryItems, int totalDirectoryItems, int importedFileItems, int totalFileItems);
    
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable)]
    [Guid("27354137-7F64-5B0F-8F00-5D77AFBE261E")]
    [ComImport()]
    public interface DWriteEngine2Events {
        [DispId(0x100)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update([In(), MarshalAs(UnmanagedType.IDispatch)] object sender, [In(), MarshalAs(UnmanagedType.IDispatch)] object progress);
    }
    
    /// <summary>
    /// Same pattern for the write engine: subscribing to Update connects to the DWriteEngine2Events
    /// sink.
    /// </summary>
    [ComVisible(false)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComEventInterface(typeof(DWriteEngine2Events), typeof(DWriteEngine2_EventProvider))]
    public interface DWriteEngine2_Event {
        
        event DWriteEngine2_EventHandler Update;
    }
}
