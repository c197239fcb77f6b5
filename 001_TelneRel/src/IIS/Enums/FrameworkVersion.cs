/*
 * Enumerates five framework versions, numbered implicitly from 0 (Fx10) to 4 (Fx35).
 */
namespace TelneRel.IIS.Enums
{
    public enum FrameworkVersion
    {
        Fx10,
        Fx11,
        Fx20,
        Fx30,
        Fx35
    }
}
