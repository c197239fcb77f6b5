/*
 * Enumerates IIS components, numbered implicitly from 0 (Common) to 15 (TSWebClient), so inserting
 * or reordering members renumbers every later member.
 */
namespace TelneRel.IIS.Enums
{
    public enum  InternetInformationServicesComponent
    {
        Common,
        ASP,
        FTP,
        InetMgr,
        InternetDataConnector,
        NNTP,
        ServerSideIncludes,
        SMTP,
        WebDAV,
        WWW,
        RemoteAdmin,
        BitsISAPI,
        Bits,
        FrontPageExtensions,
        InternetPrinting,
        TSWebClient
    }
}
