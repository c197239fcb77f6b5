/*
 * b extends IWCFServiceRest with Testb, which WebGet maps to GET /Testb with an XML response; c
 * extends IWCFServiceSoap with Testc, which returns a string.
 */
using System.ServiceModel;
using System.ServiceModel.Web;

namespace TelneRel.WCF
{
    [ServiceContract]
    public interface b : IWCFServiceRest
    {
        [OperationContract]
        [WebGet(UriTemplate = "/Testb", ResponseFormat = WebMessageFormat.Xml)]
        void Testb();
    }

    [ServiceContract]
    public interface c : IWCFServiceSoap
    {
        [OperationContract]
        string Testc();
    }
}
