/*
 * A byte command that also runs its action against a playout observer.
 */
using System.IO.Ports;
using System.Windows.Forms;

namespace TelneRel.ByteCommunication
{
    public interface IPlayoutCommand : ICommand
    {
        void ExecutePlayoutCommand(IPlayoutObserver observer);
    }
}
