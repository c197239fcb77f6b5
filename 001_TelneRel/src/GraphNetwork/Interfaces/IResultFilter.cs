/*
 * Extends IRenderFilter with a read-only result value of any type.
 */
namespace TelneRel.GraphNetwork.Interfaces
{
    public interface IResultFilter : IRenderFilter
    {
        object ResultValue { get; }
    }
}
