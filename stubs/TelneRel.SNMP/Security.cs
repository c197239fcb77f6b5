// Stands in for the SNMP library's security namespace, which no registry serves. v1 and v2c carry
// only a community, so the registry of v3 users holds nothing here.
namespace TelneRel.SNMP.Security
{
    /// <summary>The v3 users a parser may meet; none here.</summary>
    public sealed class UserRegistry
    {
    }
}
