/*
 * Enumerates HTTP message formats and HTTP methods; every member has a Description attribute that
 * holds its display text, such as "JSON" for Json.
 */
using System.ComponentModel;

namespace TelneRel.WCF
{
    /// <summary>
    /// Discribe HTTP message format.
    /// </summary>
    public enum HttpFormat
    {
        /// <summary>
        /// None is 0, so an HttpFormat field that is never assigned reads as None.
        /// </summary>
        [Description("None")]
        None = 0,

        [Description("XML")]
        Xml = 1,

        [Description("JSON")]
        Json = 2
    }

    /// <summary>
    /// Discribe HTTP method.
    /// </summary>
    public enum HttpMethod
    {
        /// <summary>
        /// Delete is 0, so an HttpMethod field that is never assigned reads as Delete, not Get.
        /// </summary>
        [Description("DELETE")]
        Delete = 0,

        [Description("GET")]
        Get = 1,

        [Description("HEAD")]
        Head = 2,

        [Description("METHOD")]
        Method = 3,

        [Description("OPTIONS")]
        Options = 4,

        [Description("POST")]
        Post = 5,

        [Description("PUT")]
        Put = 6,

        [Description("TRACE")]
        Trace = 7
    }
}
