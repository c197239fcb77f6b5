namespace TelneRel.WCF
{
    /// <summary>Marks a service contract that WCFHost exposes over SOAP.</summary>
    public interface IWCFServiceSoap { }

    /// <summary>Marks a service contract that WCFHost exposes over REST (web HTTP).</summary>
    public interface IWCFServiceRest { }
}
