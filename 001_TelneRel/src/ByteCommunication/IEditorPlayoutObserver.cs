/*
 * Extends the playout observer with mark-in, mark-out, preview and review.
 */
namespace TelneRel.ByteCommunication
{
    public interface IEditorPlayoutObserver : IPlayoutObserver
    {
        void MarkIn();

        void MarkOut();

        void Preview();

        void Review();
    }
}
