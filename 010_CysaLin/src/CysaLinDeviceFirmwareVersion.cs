/*
 * Declares an empty CysaLin firmware-version type that inherits everything from
 * DeviceFirmwareVersion.
 */
namespace CysaLin
{
    public class CysaLinDeviceFirmwareVersion : UpdaterLibrary.DeviceFirmwareVersion
    {
        public CysaLinDeviceFirmwareVersion() { }
    }
}
