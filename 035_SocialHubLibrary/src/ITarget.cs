/*
 * Declares a target plugin that takes messages from sources and keeps the outgoing ones in its
 * Sent list.
 */
using System.ComponentModel;
namespace SocialHubLibrary
{
    [Bindable(true)]
    public interface ITarget : IPlugin, INotifyPropertyChanged
    {
        event OnMessageTargetSentEventHandler OnMessageTargetSent;

        //central pool for outgoing messages only
        SortBindingSourceList<IMessage> Sent { get; set; }

        /// <summary>
        /// Reports success as a bool and returns the message actually sent through sentMessage.
        /// </summary>
        bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage);

        bool WithdrawsMessage();

        bool WithdrawsMessage(string sourceCommand);

         bool WithdrawsMessage(IMessage message);
    }
}
