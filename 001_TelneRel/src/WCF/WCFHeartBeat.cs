/*
 * Data contract reporting an active flag and a run time in seconds.
 */
namespace TelneRel.WCF
{
    using System.Runtime.Serialization;

    [DataContract]
    public class WCFHeartBeat
    {
        [DataMember]
        public bool Active {get;set;}

        [DataMember]
        public double RunTimeSeconds { get; set; }
    }
}
