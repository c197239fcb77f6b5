/*
 * Enumerates the kinds of change a profile can report, ending with Other.
 */
namespace TelneRel.Profile
{
    public enum ProfileChangeType
    {
        Name,
        ReadOnly,
        SetValue,
        RemoveEntry,
        RemoveSection,
        Other
    }
}
