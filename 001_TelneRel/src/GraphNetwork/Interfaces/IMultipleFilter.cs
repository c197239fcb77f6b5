/*
 * Declares operations that add one more input or output pin.
 */
namespace TelneRel.GraphNetwork.Interfaces
{
    public interface IMultipleFilter
    {
        void AddInPin();

        void AddOutPin();

    }
}
