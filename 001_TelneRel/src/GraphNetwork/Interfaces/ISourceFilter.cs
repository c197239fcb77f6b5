/*
 * Extends IFilter with a settable source value of any type.
 */
namespace TelneRel.GraphNetwork.Interfaces
{
    public interface ISourceFilter : IFilter
    {
        object SourceValue { set; get; }
    }
}
