/*
 * Handler signature that receives a channel and the raw message bytes.
 */
using TelneRel;

namespace TelneRel.ByteCommunication
{
    public delegate void VDCPCommandHandler(IChannel vdcpWrapper, byte[] message);
}
