using System.Runtime.InteropServices;
using FILETIME = System.Runtime.InteropServices.ComTypes.FILETIME;
using System.Diagnostics;
using System;
using System.Threading;


namespace TelneRel
{
    /// <summary>
    /// A class that gives important process information
    /// </summary>
    public class TaskManager : IDisposable
    {
        #region Private members

        private Process initialProcess = null;
        private PerformanceCounter cpuPerf = null;

        private float _totalCpuUsage;

        private long _sysKernel = 0;
        private long _sysUser = 0;
        private long _sysIdle = 0;
        private long _totalTicks = 0;

        // these are the private ones exposed to public
        private int _threads = 0;
        private int _totalGDIObjects = 0;
        private int _totalUserObjects = 0;
        private int _totalHandles = 0;
        private long _memWorking64 = 0;
        private long _memPeakWorking64 = 0;
        private long _memPeakVirtual64 = 0;
        private long _memPagedSystem64 = 0;
        private long _memPaged64 = 0;
        private long _memNonPaged64 = 0;
        private long _memPrivate64 = 0;
        private uint _pageFaults = 0;

        private double _totCpuUsage;
        private double _processCpuUsage;


        private DateTime _lastRun;   // last CPU usage calculated
        private FILETIME _prevSysKernel;
        private FILETIME _prevSysUser;
        private FILETIME _prevSysIdle;

        private long _runCount;

        #endregion

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <remarks>When you want to focus on a specific process
        /// instead of the current process, pass a Process object.</remarks>
        public TaskManager(Process p)
        {
            initialProcess = p;

            // A value of -1 means not yet measured; the cached value is returned until a sample
            // has been taken.
            _totCpuUsage = -1;
            _processCpuUsage = -1;
            _lastRun = DateTime.MinValue;
            _prevSysUser.dwLowDateTime = _prevSysUser.dwHighDateTime = 0;
            _prevSysKernel.dwLowDateTime = _prevSysKernel.dwHighDateTime = 0;
            _prevSysIdle.dwLowDateTime = _prevSysIdle.dwHighDateTime = 0;
            _runCount = 0;

            // The counter category may be missing or inaccessible on some systems; a null counter
            // makes UsePerfCounter false and selects the computed fallback.
            try { cpuPerf = new PerformanceCounter("Processor Information", "% Processor Utility", "_Total"); }
            catch { cpuPerf = null; }
        }

        /// <summary>
        /// Overloaded constructor
        /// </summary>
        public TaskManager()
            : this(null) { }

        /// <summary>
        /// Monitor process/app
        /// </summary>
        public void Diagnostic()
        {
            // With no process given, the current process is opened fresh each call and disposed
            // right away, so nothing is held between calls.
            if (initialProcess == null) //no input process, get all
            {
                using (Process p = Process.GetCurrentProcess())
                {
                    Calculate(p);
                }
            }
            else  //monitor a particular process
            {
                // Process caches its figures until Refresh is called, so without this the same
                // values would be reported every time.
                if (initialProcess != null) initialProcess.Refresh();
                Calculate(initialProcess);
            }
        }

        #region Page Fault

        /// <summary>
        /// Get Page Fault for a given process
        /// </summary>
        /// <param name="process"></param>
        /// <returns>Number of page fault</returns>
        public uint GetPageFaultCount(Process process)
        {
            uint ret = 0;

            if (process == null) return ret;
            IntPtr handle = process.Handle;
            if (handle == System.IntPtr.Zero) return ret;

            try
            {
                PROCESS_MEMORY_COUNTERS counters;
                // The API requires cb to hold the structure size before the call.
                counters.cb = (uint)Marshal.SizeOf(typeof(PROCESS_MEMORY_COUNTERS));
                if (GetProcessMemoryInfo(handle, out counters, counters.cb))
                {
                    ret = counters.PageFaultCount;
                }
            }
            catch { ret = 0; }

            return ret;
        }

        /// <summary>
        /// Get Page Fault for the default process
        /// </summary>
        /// <returns>Number of page fault</returns>
        public uint GetPageFaultCount() { return GetPageFaultCount(initialProcess); }

        #endregion

        #region CPU
        /// <summary>
        /// Returns process' CPU psage
        /// </summary>
        /// <param name="process"></param>
        /// <returns>Double value of cpu usage</returns>
        public double GetUsage(Process process)
        {
            double ret = _processCpuUsage;

            if (process == null) return ret;

            FILETIME sysIdle, sysKernel, sysUser;

            // get the CPU time for this process
            TimeSpan procTime = process.TotalProcessorTime;

            // get the system CPU times
            if (!GetSystemTimes(out sysIdle, out sysKernel, out sysUser))
            {
                //failed
                return ret;
            }

            // The previous system kernel and user times are rebuilt from the stored 64-bit values
            // rather than from the FILETIME fields, so GetTotalUsage updating _prevSysKernel and
            // _prevSysUser does not shift the baseline used here.
            FILETIME prevKernel, prevUser;
            prevKernel.dwLowDateTime = (int)(_sysKernel & 0xffffffff);
            prevKernel.dwHighDateTime = (int)(_sysKernel >> 32);

            prevUser.dwLowDateTime = (int)(_sysUser & 0xffffffff);
            prevUser.dwHighDateTime = (int)(_sysUser >> 32);

            // calculate Idle time 
            ulong sysKernelDiff = SubtractTimes(sysKernel, prevKernel);
            ulong sysUserDiff = SubtractTimes(sysUser, prevUser);

            // Kernel time as returned by GetSystemTimes includes idle time, so this total covers
            // all cores, busy and idle, over the interval.
            ulong sysTotal = sysKernelDiff + sysUserDiff;
            // Process ticks and FILETIME values are both 100-nanosecond units, so the ratio needs
            // no scaling; for example, 50,000 process ticks against 200,000 system ticks gives 25
            // percent.
            long procTotal = procTime.Ticks - _totalTicks;

            // On the first call both baselines are zero, so the result is the share of all CPU
            // time since boot, not a recent sample.
            if (sysTotal != 0)
            {
                ret = (100.0 * procTotal) / sysTotal;
            }

            // store the times
            _totalTicks = procTime.Ticks;

            uint uiLow = 0;
            uiLow = (uint)(sysKernel.dwLowDateTime);
            _sysKernel = ((long)sysKernel.dwHighDateTime) << 32 | ((long)uiLow &
                (uint)0xffffffff);

            uiLow = (uint)(sysUser.dwLowDateTime);
            _sysUser = ((long)sysUser.dwHighDateTime) << 32 | ((long)uiLow &
              (uint)0xffffffff);

            _processCpuUsage = ret;

            return ret;
        }

        /// <summary>
        /// Returns default process' CPU usage
        /// </summary>
        /// <returns></returns>
        public double GetUsage() { return GetUsage(initialProcess); }

        /// <summary>
        /// Returns whole system CPU usage 
        /// </summary>
        /// <returns></returns>
        public double GetTotalUsage()
        {
            double ret = _totCpuUsage;

            // Only the caller that raises the counter from zero to one does the sampling;
            // overlapping callers skip the body and get the last stored value, and every path
            // decrements once to restore the count.
            if (Interlocked.Increment(ref _runCount) == 1)
            {
                // Samples closer than 250 ms apart give small, noisy differences, so the cached
                // value is returned instead.
                if (!this.EnoughTimePassed)
                {
                    Interlocked.Decrement(ref _runCount);
                    return ret;
                }

                // System usage is derived here from idle time.
                {
                    FILETIME sysIdle, sysKernel, sysUser;

                    if (!GetSystemTimes(out sysIdle, out sysKernel, out sysUser))
                    {
                        // aborts the method property
                        Interlocked.Decrement(ref _runCount);
                        return ret;
                    }

                    double cpuCopy = 0;
                    // With no previous sample there is nothing to subtract from, so the first
                    // result is 0 and only the baselines are stored.
                    if (!this.IsFirstRun)
                    {
                        // update the values

                        // calculate Idle time 
                        ulong sysKernelDiff = SubtractTimes(sysKernel, _prevSysKernel);
                        ulong sysUserDiff = SubtractTimes(sysUser, _prevSysUser);

                        ulong sysTotal = sysKernelDiff + sysUserDiff;

                        ulong sysIdleDifference = SubtractTimes(sysIdle, _prevSysIdle);
                        if (sysTotal != 0)
                        {
                            // Busy share equals 100 minus the idle share; for example, 600 idle
                            // ticks out of 1,000 total gives 40 percent.
                            double i = (100.0 - (100.0 * sysIdleDifference) / sysTotal);
                            // Timer skew between the three readings can push the value slightly
                            // outside 0 to 100, so it is clamped.
                            if (i < 0)
                                i = 0;
                            if (i > 100)
                                i = 100;

                            cpuCopy = i;
                        }
                    }
                    _prevSysIdle = sysIdle;
                    _prevSysKernel = sysKernel;
                    _prevSysUser = sysUser;

                    _totCpuUsage = cpuCopy;
                }

                // The performance counter value takes priority when it could be created; the
                // computed value is the fallback.
                if (UsePerfCounter) _totalCpuUsage = cpuPerf.NextValue();
                else
                    _totalCpuUsage = (float)_totCpuUsage;

                // The time stamp is set only after a completed sample, which also ends the
                // first-run state checked by IsFirstRun.
                _lastRun = DateTime.UtcNow;

                ret = _totalCpuUsage;
            }
            Interlocked.Decrement(ref _runCount);

            return ret;
        }

        #endregion

        #region Get Running Threads

        /// <summary>
        /// Returns total Graphical Device Interface (GDI) count
        /// </summary>
        /// <param name="process"></param>
        /// <returns></returns>
        public int GetGDIObject(Process process)
        {
            int ret = -1;

            if (process == null) return ret;
            IntPtr handle = process.Handle;
            if (handle == System.IntPtr.Zero) return ret;

            // Flag 0 asks GetGuiResources for the GDI object count; -1 marks that no count was
            // obtained.
            try { ret = GetGuiResources(handle, 0); }
            catch { ret = -1; }

            return ret;
        }

        /// <summary>
        /// Returns default GDI object
        /// </summary>
        /// <returns></returns>
        public int GetGDIObject() { return GetGDIObject(initialProcess); }

        /// <summary>
        /// Returns USER object count for a given process
        /// </summary>
        /// <param name="process"></param>
        /// <returns></returns>
        public int GetUSERObject(Process process)
        {
            int ret = -1;

            if (process == null) return ret;
            IntPtr handle = process.Handle;
            if (handle == System.IntPtr.Zero) return ret;

            // Flag 1 asks for the USER object count.
            try { ret = GetGuiResources(handle, 1); }
            catch { ret = -1; }

            return ret;
        }

        /// <summary>
        /// Returns default USER object count
        /// </summary>
        /// <returns></returns>
        public int GetUSERObject() { return GetUSERObject(initialProcess); }

        #endregion
        /// <summary>
        /// Free resource
        /// </summary>
        public void Dispose()
        {
            // The instance takes ownership of a Process passed to the constructor and disposes it
            // here.
            if (initialProcess != null) initialProcess.Dispose();
            initialProcess = null;
            if (cpuPerf != null) cpuPerf.Dispose();
            cpuPerf = null;
        }

        /// <summary>
        /// Returns USER object count for a given process handle
        /// </summary>
        /// <param name="hProcess"></param>
        /// <returns></returns>
        public static int GetGuiResourcesCount(IntPtr hProcess)
        {
            // With no flag given, the USER object count is returned.
            return GetGuiResourcesCount(hProcess, 1);
        }

        /// <summary>
        /// Returns GDI (iFlag=0) or USER (iFlag=1) object count for a given process handle
        /// </summary>
        /// <param name="hProcess"></param>
        /// <param name="iFlag"></param>
        /// <returns></returns>
        public static int GetGuiResourcesCount(IntPtr hProcess, int iFlag)
        {
            return GetGuiResources(hProcess, iFlag);
        }

        #region private methods

        [DllImportAttribute("kernel32.dll", EntryPoint = "GetSystemTimes", SetLastError = true)]
        static extern bool NativeGetSystemTimes(out FILETIME lpIdleTime,
            out FILETIME lpKernelTime, out FILETIME lpUserTime);

        /// <summary>
        /// The kernel32, user32 and psapi calls below answer "failed" off Windows, where there is
        /// no such library, so the callers return their own failure values.
        /// </summary>
        private static bool IsWindows { get { return Environment.OSVersion.Platform == PlatformID.Win32NT; } }

        static bool GetSystemTimes(out FILETIME lpIdleTime, out FILETIME lpKernelTime, out FILETIME lpUserTime)
        {
            lpIdleTime = lpKernelTime = lpUserTime = new FILETIME();
            return IsWindows && NativeGetSystemTimes(out lpIdleTime, out lpKernelTime, out lpUserTime);
        }

        /// <summary>
        /// Gets GDI resource count (i.e., handle)
        /// </summary>
        /// <param name="hProcess"></param>
        /// <param name="uiFlags"></param>
        /// <returns></returns>
        public static int GetGuiResources(IntPtr hProcess, int uiFlags)
        {
            return IsWindows ? NativeGetGuiResources(hProcess, uiFlags) : -1;
        }

        [DllImport("User32", EntryPoint = "GetGuiResources")]
        private static extern int NativeGetGuiResources(
        IntPtr hProcess,  // handle of the process 
        int uiFlags       // The fuction returns GDI Objects when uiFlag=0
                          // or returns USER Objects when uiFlag=1           
    );

        /// <summary>
        /// The size fields are pointer-sized, so the layout matches the native structure in both
        /// 32-bit and 64-bit processes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct PROCESS_MEMORY_COUNTERS
        {
            public uint cb;
            public uint PageFaultCount;
            public UIntPtr PeakWorkingSetSize;
            public UIntPtr WorkingSetSize;
            public UIntPtr QuotaPeakPagedPoolUsage;
            public UIntPtr QuotaPagedPoolUsage;
            public UIntPtr QuotaPeakNonPagedPoolUsage;
            public UIntPtr QuotaNonPagedPoolUsage;
            public UIntPtr PagefileUsage;
            public UIntPtr PeakPagefileUsage;
        }

        [DllImport("psapi.dll", EntryPoint = "GetProcessMemoryInfo", SetLastError = true)]
        private static extern bool NativeGetProcessMemoryInfo(
            IntPtr hProcess,
            out PROCESS_MEMORY_COUNTERS counters,
            uint size);

        private static bool GetProcessMemoryInfo(IntPtr hProcess, out PROCESS_MEMORY_COUNTERS counters, uint size)
        {
            counters = new PROCESS_MEMORY_COUNTERS { cb = size };
            return IsWindows && NativeGetProcessMemoryInfo(hProcess, out counters, size);
        }

        private ulong SubtractTimes(FILETIME a, FILETIME b)
        {
            // Each FILETIME half is cast to uint first so a low part with the top bit set is not
            // sign-extended into the high part.
            ulong aInt = ((ulong)(uint)a.dwHighDateTime << 32) | (uint)a.dwLowDateTime;
            ulong bInt = ((ulong)(uint)b.dwHighDateTime << 32) | (uint)b.dwLowDateTime;

            // The subtraction is unsigned, so a smaller first value wraps around to a very large
            // number rather than going negative.
            return (aInt - bInt);
        }

        private void Calculate(Process p)
        {
            if (p == null) return;

            // Thread, handle and memory figures reflect the Process snapshot, which Diagnostic
            // refreshes before calling this.
            if (p.Threads != null) _threads = p.Threads.Count;

            _totalGDIObjects = GetGDIObject(p);
            _totalUserObjects = GetUSERObject(p);
            _totalHandles = p.HandleCount;

            _memWorking64 = p.WorkingSet64;
            _memPeakWorking64 = p.PeakWorkingSet64;
            _memPeakVirtual64 = p.PeakVirtualMemorySize64;
            _memPagedSystem64 = p.PagedSystemMemorySize64;
            _memPaged64 = p.PagedMemorySize64;
            _memNonPaged64 = p.NonpagedSystemMemorySize64;
            _memPrivate64 = p.PrivateMemorySize64;
            _pageFaults = GetPageFaultCount(p);
        }

        private bool EnoughTimePassed
        {
            get
            {
                //Allow calculation every 1/4 second
                const int minimumElapsedMS = 250;

                TimeSpan sinceLast = DateTime.UtcNow - _lastRun;
                // The comparison is strict, so exactly 250 ms since the last sample is not yet
                // enough.
                return sinceLast.TotalMilliseconds > minimumElapsedMS;
            }
        }

        private bool IsFirstRun
        {
            get
            {
                // MinValue is set only in the constructor and replaced after the first completed
                // sample.
                return (_lastRun == DateTime.MinValue);
            }
        }

        #endregion

        #region Properties
        public bool UsePerfCounter
        {
            get
            {
                return cpuPerf != null;
            }
        }

        /// <summary>
        /// These setters change the baselines GetUsage subtracts from, so assigning them alters the
        /// next usage result.
        /// </summary>
        public long SysKernel { get { return _sysKernel; } set { _sysKernel = value; } }
        public long SysUser { get { return _sysUser; } set { _sysUser = value; } }
        public long SysIdle { get { return _sysIdle; } set { _sysIdle = value; } }
        public long TotalTicks { get { return _totalTicks; } set { _totalTicks = value; } }


        /// <summary>
        /// Number of running threads
        /// </summary>
        public int Threads
        {
            get { return _threads; }
        }

        /// <summary>
        /// Number of GDI objects
        /// </summary>
        public int GDIObjects
        {
            get { return _totalGDIObjects; }
        }

        /// <summary>
        /// Number of USER objects
        /// </summary>
        public int UserObjects
        {
            get { return _totalUserObjects; }
        }

        /// <summary>
        /// Number of Handles
        /// </summary>
        /// <remarks>Handles are raw system objects generally managed by the Operating System.  
        /// GDI and User objects are wrapped system objects generally handled by the framework/application.</remarks>
        public int Handles
        {
            get { return _totalHandles; }
        }

        /// <summary>
        /// Bytes used with main memory device
        /// </summary>
        public long MemoryWorking64
        {
            get { return _memWorking64; }
        }

        /// <summary>
        /// Peak working set size for main memory device
        /// </summary>
        /// <remarks>beware when comparing 32 to 64 bit processes.  64 bit processes will get different numbers.</remarks>
        public long MemoryPeakWorking64
        {
            get { return _memPeakWorking64; }
        }

        /// <summary>
        /// Peak virtual memory used 
        /// </summary>
        /// <remarks>beware when comparing 32 to 64 bit processes.  64 bit processes will get different numbers.</remarks>
        public long MemoryPeakVirtual64
        {
            get { return _memPeakVirtual64; }
        }

        /// <summary>
        /// Bytes used with paged to disk memory
        /// </summary>
        /// <remarks>beware when comparing 32 to 64 bit processes.  64 bit processes will get different numbers.</remarks>
        public long MemoryPagedSystem64
        {
            get { return _memPagedSystem64; }
        }

        /// <summary>
        /// Bytes used with paged to disk memory
        /// </summary>
        /// <remarks>beware when comparing 32 to 64 bit processes.  64 bit processes will get different numbers.</remarks>
        public long MemoryPaged64
        {
            get { return _memPaged64; }
        }

        /// <summary>
        /// Bytes used with non-paged system memory
        /// </summary>
        public long MemoryNonPaged64
        {
            get { return _memNonPaged64; }
        }

        /// <summary>
        /// Memory exclusively used by the process
        /// </summary>
        public long MemoryPrivate64
        {
            get { return _memPrivate64; }
        }

        /// <summary>
        /// Page Faults returned as a number of page faults
        /// </summary>
        public uint PageFaults
        {
            get { return _pageFaults; }
        }
        #endregion
    }
}
