/*
 * A command exposes a description and the bytes to transmit.
 */
namespace TelneRel.ByteCommunication
{
    public interface ICommand
    {
        string Description { get; }

        byte[] GetBytes();
    }
}
