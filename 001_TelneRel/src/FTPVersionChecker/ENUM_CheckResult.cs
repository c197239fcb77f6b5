/*
 * Enumerates version-check outcomes; None is zero, the default value.
 */
namespace TelneRel.FTPVersionChecker
{
    public enum ENUM_CheckResult
    {
        None = 0,
        Ok = 1,
        Failed = 2,
        Downloaded = 3,
        CancelByUser = 4
    };
}
