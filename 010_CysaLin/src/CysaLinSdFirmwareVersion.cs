/*
 * Declares a further empty subtype that adds nothing to DeviceFirmwareVersion.
 */
namespace CysaLin
{
    public class CysaLinSdFirmwareVersion : UpdaterLibrary.DeviceFirmwareVersion
    {
        public CysaLinSdFirmwareVersion() { }
    }
}
