/*
 * Lists the outcomes a request can end in, from Success through rejection, rate limiting and
 * service states to connection failure.
 */
namespace SHHuaweiSms
{
    /// <summary>
    /// Represents states for request results
    /// </summary>
    public enum RequestResult
    {
        Success,
        DatabaseNotFound,
        BadRequest,
        Unauthorized,
        NotAcceptable,
        RateLimited,
        HuaweiApiIsDown,
        HuaweiApiIsOverloaded,
        ConnectionFailure,
        Unknown,
        ProxyAuthenticationRequired
    }
}
