/*
 * Serializable error description that carries a numeric code, a message and a stack-trace text as
 * WCF data. The constructors chain down to the three-argument one, filling gaps with empty
 * strings; the parameterless one uses code 200. Create builds an instance from an HTTP status
 * code.
 */
namespace TelneRel.WCF
{
    using System.Net;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract]
    public class WcfException
    {
        [DataMember]
        public int Code { get; private set; }

        [DataMember]
        public string Message { get; private set; }

        [DataMember]
        public string StackTrace { get; private set; }


        /// <summary>
        /// Initialize an instance of WcfException
        /// </summary>
        public WcfException(int code, string message, string stackTrace)
        {
            this.Code = code;
            this.Message = message;
            this.StackTrace = stackTrace;
        }

        public WcfException(int code, string message)
            : this(code, message, string.Empty)
        {
        }

        public WcfException(int code)
            : this(code, string.Empty)
        {

        }

        public WcfException()
            : this(200)
        {

        }

        /// <summary>
        /// Initialize WcfException instance from exception
        /// </summary>
        public static WcfException Create(HttpStatusCode code, string trace, string message)
        {
            WcfException exception = new WcfException((int)code, message);

            // For 409, 503 and 401 the trace argument is replaced by a fixed explanation, and
            // every other status keeps the caller's trace. Example:
            // Create(HttpStatusCode.Unauthorized) gives Code 401, Message "Reply Error." and the
            // session-expired text.
            if (code == HttpStatusCode.Conflict)
                exception.StackTrace = "Access denied: maximum user logins reached";
            else if (code == HttpStatusCode.ServiceUnavailable)
                exception.StackTrace = "The system is on maintenance mode.";
            else if (code == HttpStatusCode.Unauthorized)
                exception.StackTrace = "Login session expired.";
            else
                exception.StackTrace = trace;

            return exception;
        }

        public static WcfException Create(HttpStatusCode code, string trace)
        {
            return WcfException.Create(code, trace, "Reply Error.");
        }

        public static WcfException Create(HttpStatusCode code)
        {
            return WcfException.Create(code, string.Empty);
        }
    }
}
