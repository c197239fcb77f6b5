/*
 * Two sync modes for MOS objects: slave is 0 and master is 1.
 */
using System.Xml.Serialization;
using System.Xml.XPath;

namespace TelneRel.ByteCommunication
{
    public enum MOSObjectSyncMode
    {
        slave,
        master,
    }
}
