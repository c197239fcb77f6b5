/*
 * Single-instance WCF service that hosts itself through WCFHost, passing c and b as the contract
 * types for its SOAP and REST endpoints; Testc answers with the fixed string "Test".
 */
namespace TelneRel.WCF
{
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Web;


    [System.ServiceModel.ServiceBehavior(InstanceContextMode = System.ServiceModel.InstanceContextMode.Single,
                                          AddressFilterMode = System.ServiceModel.AddressFilterMode.Any)]
    public class Miaclasse : WCFHost<c,b>, c, IWCFServiceSoap, b, IWCFServiceRest
    {
        public void Testb()
        {
            throw new NotImplementedException();
        }

        public string Testc()
        {
            return "Test";
        }
    }
}
