/*
 * Declares another empty DeviceMessage subtype with only a parameterless constructor.
 */
namespace CysaLin
{
    public class CysaLinSdMessage : UpdaterLibrary.DeviceMessage
    {
        public CysaLinSdMessage() { }
    }
}
