using System;
using System.ComponentModel;
using System.Drawing;
using TelneRel;
namespace SocialHubLibrary
{
    /// <summary>
    /// Members shared by every source and target plugin; Bindable lets forms controls bind to them
    /// directly.
    /// </summary>
    [Bindable(true)]
    public interface IPlugin : INotifyPropertyChanged
    {
        event OnPluignStatusChangedHandler OnPluignStatusChanged;

        //auto generated guid for every source
        NWGuid Guid { get; set; }

        [Bindable(true)]
        string Name { get; set; }
        Color Color { get; set; }

        //Avatar: containing both the local file path and the image itself
        [Bindable(true)]
        Image Avatar { get; set; }

        /// <summary>
        /// The bool result reports whether the plugin's list changed.
        /// </summary>
        bool AddMessage(IMessage message);
        bool RemoveMessage(IMessage message);

        /// <summary>
        /// Key used to tell plugins apart when they are stored or looked up.
        /// </summary>
        string GetKey();

        string ToDisplay();
    }
}
