/*
 * Enumerates IIS versions; IIS4 is 0 and IIS8 is 5.
 */
namespace TelneRel.IIS.Enums
{
    public enum InternetInformationServicesVersion
    {
        IIS4 = 0,
        IIS5,
        IIS51,
        IIS6,
        IIS7,
        IIS8
    }
}
