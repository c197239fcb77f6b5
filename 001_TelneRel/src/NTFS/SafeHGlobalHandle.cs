/*
 * Owns a block of unmanaged memory from Marshal.AllocHGlobal through SafeHandle, so the runtime
 * frees it with FreeHGlobal once, when the handle is disposed or finalized; the requested byte
 * count is kept in Size.
 */
namespace TelneRel.NTFS
{
    using System;
    using System.Runtime.ConstrainedExecution;
    using System.Runtime.InteropServices;

    internal sealed class SafeHGlobalHandle : SafeHandle
    {
        private readonly int _size;


        /// <summary>
        /// Constructor
        /// </summary>
        [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
        private SafeHGlobalHandle(IntPtr toManage, int size)
            : base(IntPtr.Zero, true)
        {
            this._size = size;
            base.SetHandle(toManage);
        }

        /// <summary>
        /// Constructor
        /// </summary>
        private SafeHGlobalHandle()
            : base(IntPtr.Zero, true)
        {
        }

        /// <summary>
        /// A zero pointer counts as invalid, and SafeHandle skips ReleaseHandle for invalid
        /// handles, so an instance from Invalid() frees nothing and reports Size 0.
        /// </summary>
        public override bool IsInvalid
        {
            get { return (IntPtr.Zero == base.handle); }
        }

        public int Size
        {
            get { return this._size; }
        }

        public static SafeHGlobalHandle Allocate(int bytes)
        {
            return new SafeHGlobalHandle(Marshal.AllocHGlobal(bytes), bytes);
        }

        public static SafeHGlobalHandle Invalid()
        {
            return new SafeHGlobalHandle();
        }

        protected override bool ReleaseHandle()
        {
            Marshal.FreeHGlobal(base.handle);
            return true;
        }
    }
}
