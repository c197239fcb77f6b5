namespace TelneRel.GraphNetwork.Interfaces
{
    /// <summary>A filter at the end of a graph, where its result is rendered.</summary>
    public interface IRenderFilter : IFilter
    {
    }
}
