using System.IO.Ports;

namespace TelneRel.ByteCommunication
{
    /// <summary>The settings of a serial channel, as SerialPort takes them.</summary>
    public class SerialPortSettings : IChannelSettings
    {
        public string PortName { get; set; }
        public int BaudRate { get; set; } = 9600;
        public Parity ParitySetting { get; set; } = Parity.None;
        public int DataBits { get; set; } = 8;
        public StopBits StopBitsSetting { get; set; } = StopBits.One;
        public Handshake HandshakeSetting { get; set; } = Handshake.None;
        public int ReadTimeout { get; set; } = 500;
        public int WriteTimeout { get; set; } = 500;
        public int ReadBufferSize { get; set; } = 4096;
        public int WriteBufferSize { get; set; } = 2048;
    }
}
