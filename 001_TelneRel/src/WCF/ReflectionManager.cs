/*
 * Finds the REST operations of a WCF service contract by reflection and calls them over plain
 * HTTP. Load walks the given interface and the interfaces it inherits, turning each method that
 * carries WebGet or WebInvoke into an OperationDataContract kept in Operations. ToURL joins
 * Namespace with an operation's string form to build the request address. Execute sends a GET, or
 * a POST with the given body, and returns the trimmed reply text or an exception message.
 * ExecuteAsync runs Execute through a delegate's asynchronous call and hands the result, with
 * caller state, to a caller callback.
 */
namespace TelneRel.WCF
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Reflection;
    using System.Runtime.Remoting.Messaging;
    using System.ServiceModel;
    using System.ServiceModel.Web;

    public class ReflectionManager : IDisposable
    {
        /// <summary>
        /// Delegate for execute callback
        /// </summary>
        public delegate void ExecuteDelegate(string result, object state);

        /// <summary>
        /// Async execution delegate
        /// </summary>
        private delegate string ExecuteRetrieveDelegate(OperationDataContract data, string uriString, byte[] extra);


        /// <summary>
        /// Gets or sets namespace used to identify client reference
        /// </summary>
        public string Namespace {get;set;}

        /// <summary>
        /// Request timeout in seconds; Execute multiplies it by 1000, so the default 10 gives
        /// HttpWebRequest a 10000 ms timeout.
        /// </summary>
        public int Timeout { get; set; }

        /// <summary>
        /// Gets all operations information inside contract
        /// </summary>
        public List<OperationDataContract> Operations { get; private set; }
        
        /// <summary>
        /// Gets boolean condition if ReflectionManager is initialized
        /// </summary>
        public bool IsInitialized { get; private set; }



        /// <summary>
        /// Execution process callback
        /// </summary>
        /// <param name="ar"></param>
        private void ExecuteRetrieveCallback(IAsyncResult ar)
        {
            if (ar == null || ar.AsyncState == null)
                return;

            // The AsyncResult exposes the delegate that BeginInvoke was called on, and EndInvoke
            // must be called on that delegate to collect the string that Execute returned.
            ExecuteRetrieveDelegate del = (ExecuteRetrieveDelegate)((AsyncResult)ar).AsyncDelegate;
            if (del == null)
                return;

            string result = del.EndInvoke(ar);

            if (ar.AsyncState == null)
                return;

            // State is the two-element array built in ExecuteAsync, with the caller's callback
            // first and the caller's own state second; any other shape drops the result without
            // calling anyone.
            object[] state = ar.AsyncState as object[];
            if (state == null || !(state.Length == 2))
                return;

            ExecuteDelegate callback = (ExecuteDelegate)state[0];
            object obj = state[1];

            if (callback != null)
                callback(result, obj);
        }


        /// <summary>
        /// Create an instance of ReflectionManager initialized with deferent options
        /// </summary>
        /// <param name="sNamespace">Client base namespace</param>
        public ReflectionManager(string sNamespace)
        {
            this.Namespace = sNamespace;
            this.Operations = new List<OperationDataContract>();
            this.IsInitialized = false;
            this.Timeout = 10;
        }

        
        /// <summary>
        /// Load interface type instance
        /// </summary>
        /// <returns>Return true if operation success</returns>
        public bool Load(Type tInterface)
        {
            // IsInitialized is reset first, so a failed Load leaves the manager marked
            // uninitialized even after an earlier success; Operations is not cleared, so repeated
            // Loads append to the same list.
            this.IsInitialized = false;

            if (tInterface == null)
                return this.IsInitialized;

            object[] aAttr = tInterface.GetCustomAttributes(typeof(ServiceContractAttribute), true);
            // The interface must carry exactly one ServiceContractAttribute, inherited ones
            // included, or nothing is loaded.
            if (aAttr == null || !(aAttr.Length == 1))
                return this.IsInitialized;

            aAttr = null;
            this.IsInitialized = true;

            if (this.Operations == null)
                this.Operations = new List<OperationDataContract>();

            // Load base interface
            this.LoadInterface(tInterface);


            // Enum contract inheritance
            Type[] iTypes = tInterface.GetInterfaces();
            // GetMethods on an interface does not return members of its base interfaces, so each
            // inherited interface is loaded separately; LoadInterface skips any of them that lack
            // a service contract attribute.
            if (iTypes != null)
            {
                foreach (Type tBase in iTypes)
                {
                    this.LoadInterface(tBase);
                }
            }
            iTypes = null;

            return this.IsInitialized;
        }

        /// <summary>
        /// Converts data reference to URL referring to the same object
        /// </summary>
        /// <returns>Custom string rappresenting URI to call</returns>
        public string ToURL(OperationDataContract data)
        {
            if (string.IsNullOrEmpty(this.Namespace))
                return string.Empty;

            if (data == null)
                return string.Empty;
                        
            // Plain concatenation with no separator added, so Namespace must already end where the
            // operation's string form begins.
            return this.Namespace + data.ToString();
        }
        
        /// <summary>
        /// Convert string format
        /// </summary>
        /// <returns>Custom string rappresenting URI to call</returns>
        public string ToURL(string sCustomUrl)
        {
            if (string.IsNullOrEmpty(this.Namespace))
                return string.Empty;

            return this.Namespace + sCustomUrl;
        }


        /// <summary>
        /// Send asynchronous request to service
        /// </summary>
        /// <param name="data">Contract to send</param>
        /// <param name="uriString">String referring to URI inside contract</param>
        /// <param name="extra">Extra data to send with contract execution</param>
        /// <param name="callback">Delegate reference for response</param>
        public void ExecuteAsync(OperationDataContract data, string uriString, byte[] extra, ExecuteDelegate callback, object state)
        {
            // BeginInvoke runs Execute on a thread-pool thread and calls ExecuteRetrieveCallback
            // when it finishes; the callback and state are packed into one array because
            // BeginInvoke carries a single state object.
            ExecuteRetrieveDelegate operation = new ExecuteRetrieveDelegate(this.Execute);
            AsyncCallback eCallback = new AsyncCallback(this.ExecuteRetrieveCallback);
            operation.BeginInvoke(data, uriString, extra, eCallback, new object[] { callback, state });
        }

        /// <summary>
        /// Execute request
        /// </summary>
        /// <returns>Operation reply from specified operation</returns>
        public string Execute(OperationDataContract data, string uriString, byte[] extra)
        {
            // Every path returns a string: empty when data is null, when a POST has no body, or
            // when the method is neither GET nor POST, and the exception message when the request
            // fails.
            string response = string.Empty;
            if (data == null)
                return response;

            try
            {  
                // A null or malformed uriString throws here, and the catch below turns it into the
                // returned text; ToURL gives an empty string when Namespace is unset, so that case
                // also ends up here.
                Uri evUri = new Uri(uriString);
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(evUri);

                request.Proxy = new WebProxy(evUri, true);

                // Any other HttpFormat value leaves Content-Type unset.
                if (data.Format == HttpFormat.None)
                    request.ContentType = "application/x-www-form-urlencoded";
                else if (data.Format == HttpFormat.Xml)
                    request.ContentType = "application/xml";
                else if (data.Format == HttpFormat.Json)
                    request.ContentType = "application/json";

                request.Method = EnumDescription.GetDescription(data.Method);
                request.Timeout = Timeout * 1000;

                
                // GET sends no body, so extra is ignored on this path.
                if (data.Method == HttpMethod.Get)
                {
                    using (WebResponse httpResponse = request.GetResponse())
                    {
                        if (httpResponse != null)
                        {
                            using (StreamReader reader = new StreamReader(httpResponse.GetResponseStream()))
                            {
                                response = reader.ReadToEnd().Trim();
                            }
                        }
                    }
                        
                    request = null;
                }
                else if (data.Method == HttpMethod.Post)
                {
                    if (extra == null)
                        return response;

                    // ContentLength must be set before GetRequestStream, and the whole body is
                    // written before GetResponse sends the request and waits for the reply.
                    request.ContentLength = extra.Length;

                    using (Stream requestStream = request.GetRequestStream())
                    {
                        requestStream.Write(extra, 0, extra.Length);
                        requestStream.Close();
                        
                        using (WebResponse httpResponse = request.GetResponse())
                        {
                            if (httpResponse != null)
                            {
                                using (StreamReader reader = new StreamReader(httpResponse.GetResponseStream()))
                                {
                                    response = reader.ReadToEnd().Trim();
                                }
                            }
                        }
                    }

                    request = null;
                }
            }
            catch (FaultException<WcfException> exception)
            {
                // Caught before the general handler so a typed fault matches first; in both cases
                // only the message text reaches the caller, so the result does not show whether
                // the string is a reply or an error.
                response = exception.Message;
            }
            catch (Exception ex)
            {
                response = ex.Message;
            }

            return response;
        }

        /// <summary>
        /// Execute request with POST_DATA
        /// </summary>
        public string Execute(OperationDataContract data, byte[] extra)
        {
            return this.Execute(data, this.ToURL(data), extra);
        }

        /// <summary>
        /// Execute request without POST_DATA
        /// </summary>
        public string Execute(OperationDataContract data)
        {
            // Passes a null body, so an operation marked POST and called this way returns an empty
            // string without sending anything.
            return this.Execute(data, null);
        }


        /// <summary>
        /// Dispose ReflectionManager
        /// </summary>
        public void Dispose()
        {
            // Only drops the operation list; LoadInterface does nothing until Load creates a new
            // list.
            this.Operations = null;
        }


        /// <summary>
        /// Load interface operations
        /// </summary>
        private void LoadInterface(Type tInterface)
        {
            if (tInterface == null)
                return;

            if (this.Operations == null)
                return;

            // Interfaces without exactly one ServiceContractAttribute add no operations.
            object[] aAttr = tInterface.GetCustomAttributes(typeof(ServiceContractAttribute), true);
            if (aAttr == null || !(aAttr.Length == 1))
                return;

            aAttr = null;


            MethodInfo[] mInfos = tInterface.GetMethods();
            if (mInfos == null || mInfos.Length == 0)
                return;

            // Load direct interface methods
            foreach (MethodInfo mInfo in mInfos)
            {
                if (mInfo == null)
                {
                    continue;
                }

                string sName = mInfo.Name;
                OperationDataContract data = null;


                aAttr = mInfo.GetCustomAttributes(typeof(WebGetAttribute), true);
                if (aAttr != null && aAttr.Length != 0)
                {
                    data = new OperationDataContract((WebGetAttribute)aAttr[0], sName);
                }


                // WebInvoke is checked after WebGet, so a method carrying both is recorded with
                // its WebInvoke settings; methods with neither are left out.
                aAttr = mInfo.GetCustomAttributes(typeof(WebInvokeAttribute), true);
                if (aAttr != null && aAttr.Length != 0)
                {
                    data = new OperationDataContract((WebInvokeAttribute)aAttr[0], sName);
                }


                if (data != null)
                    this.Operations.Add(data);

                aAttr = null;
                data = null;
            }
            mInfos = null;
        }
    }
}
