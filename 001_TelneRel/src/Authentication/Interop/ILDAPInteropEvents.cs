using System.Runtime.InteropServices;

namespace TelneRel.Authentication.Interop
{
    /// <summary>The events LDAPInterop offers to COM clients: none so far.</summary>
    [ComVisible(true)]
    [Guid("5A0B4C2E-3D61-4F8B-9E27-6C1D8A4B7F30")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILDAPInteropEvents
    {
    }
}
