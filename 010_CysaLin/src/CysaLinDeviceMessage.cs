/*
 * Declares the device message type that CysaLinDevice uses for its progress reports; it adds
 * nothing to DeviceMessage.
 */
namespace CysaLin
{
    public class CysaLinDeviceMessage : UpdaterLibrary.DeviceMessage
    {
        public CysaLinDeviceMessage() { }
    }
}
