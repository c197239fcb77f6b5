namespace TelneRel.WCF
{
    using System;
    using TelneRel.Logger;
    using System.ServiceModel;
    using System.ServiceModel.Description;
    using System.ServiceModel.Web;

    /// <summary>
    /// Passing this object to the ServiceHost constructor works only when the service runs in
    /// InstanceContextMode.Single, which is why that mode is set here.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single,
                     AddressFilterMode = AddressFilterMode.Any)]
    public abstract class WCFHost<S, W>
                            where S : IWCFServiceSoap
                            where W : IWCFServiceRest
    {
        public const string DmlWebPath = "http://localhost:{1}/DMLServer";

        public const string SoapAddress = "SOAP";

        public const string RestAddress = "REST";



        private ServiceHost host = null;

        private bool isRunning = false;


        /// <summary>
        /// Must be positive, or Start returns false without creating a host.
        /// </summary>
        public int Port { get; set; }

        public string UriPath { get; set; }



        public bool Start()
        {
            UriPath = DmlWebPath;

            bool bRet = false;

            if (this.Port <= 0)
                return bRet;

            if (string.IsNullOrEmpty(this.UriPath))
                return bRet;

            try
            {
                // The base address is built from Port alone, and the endpoint names are appended
                // to it.
                string sPath = "http://" + "localhost" + ":" + this.Port + "/Test";
                
                Uri BaseAddress = new Uri(sPath);
                                
                // Create the service host
                this.host = new ServiceHost(this, BaseAddress);


                // Endpoints must be added before Open, because the host description cannot change
                // once it is opened; if the REST step fails, SOAP is never added and the host
                // stays unopened.
                if (!this.AddWebService(RestAddress))
                    return bRet;

                if (!this.AddSoapService(SoapAddress))
                    return bRet;

                // Open can throw, for example when the port is already in use or the URL cannot be
                // registered; the catch logs the error and Start returns false.
                host.Open();
                bRet = true;
            }
            catch (Exception ex)
            {
                bRet = false;
                string sErrMsg = "Error starting service host: " + ex.Message;
                LoggerFactory.Instance.AddLog(ENUM_LogType.EXCEPTION, sErrMsg);
            }

            return bRet;
        }

        private bool AddSoapService(string sAddress)
        {
            if (host == null)
                return false;

            BasicHttpBinding binding = new BasicHttpBinding();

            // Raising every reader quota and message size to Int32.MaxValue lets large messages
            // through that the default limits would reject; the REST binding uses the same values.
            binding.ReaderQuotas.MaxDepth = Int32.MaxValue;
            binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue;
            binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue;
            binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue;
            binding.MaxReceivedMessageSize = Int32.MaxValue;
            binding.MaxBufferPoolSize = Int32.MaxValue;
            
            // Ten minutes each for sending and for the receive window.
            binding.SendTimeout = new TimeSpan(0, 10, 0);
            binding.ReceiveTimeout = new TimeSpan(0, 10, 0);


            // Add metadata publishing and mex endpoint
            host.AddServiceEndpoint(typeof(S),
                                    binding,
                                    sAddress);


            // Reuses a metadata behavior that is already present or adds a new one; HttpGetEnabled
            // publishes the service description at the HTTP base address.
            ServiceMetadataBehavior smb = host.Description.Behaviors.Find<ServiceMetadataBehavior>();
            if (smb != null)
            {
                smb.HttpGetEnabled = true;
            }
            else
            {
                ServiceMetadataBehavior xmlBehavior = new ServiceMetadataBehavior();

                xmlBehavior.HttpGetEnabled = true;
                this.host.Description.Behaviors.Add(xmlBehavior);
            }
            smb = null;

            return true;
        }

        private bool AddWebService(string sAddress)
        {
            if (host == null)
                return false;



            WebHttpBinding binding = new WebHttpBinding();

            binding.ReaderQuotas.MaxDepth = Int32.MaxValue;
            binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue;
            binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue;
            binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue;
            binding.MaxReceivedMessageSize = Int32.MaxValue;
            binding.MaxBufferPoolSize = Int32.MaxValue;
            
            binding.SendTimeout = new TimeSpan(0, 10, 0);
            binding.ReceiveTimeout = new TimeSpan(0, 10, 0);

            
            // WebGet and WebInvoke on contract W take effect only with WebHttpBehavior on the
            // endpoint, which is added below when it is absent.
            ServiceEndpoint endPoint = this.host.AddServiceEndpoint(typeof(W), binding, sAddress);
            if (endPoint == null)
            {
                string sMsg = "Can't add ServiceEndpoint to the ServiceHost. Service host can't be started.";
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, sMsg);
                return false;
            }

            WebHttpBehavior behavior = endPoint.Behaviors.Find<WebHttpBehavior>();
            if (behavior != null)
            {
                
            }
            else
            {
                WebHttpBehavior httpBehavior = new WebHttpBehavior();
                endPoint.Behaviors.Add(httpBehavior);
            }
            behavior = null;

            endPoint = null;
            return true;
        }

    }
}
