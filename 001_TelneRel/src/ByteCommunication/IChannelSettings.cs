namespace TelneRel.ByteCommunication
{
    /// <summary>The settings of a channel: NetworkSettings, MOSSettings or SerialPortSettings.</summary>
    public interface IChannelSettings
    {
    }
}
