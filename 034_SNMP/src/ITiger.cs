/*
 * Declares operations on a device reached by host, port and timeout: four setters that return an
 * int and four getters that return a TigerResult.
 */
using TIGER.SNMP;

public interface ITiger
{
  int SetActiveDataset(string sHost, int port, int iTimeout, byte iValue);

  int SetInputSource(string sHost, int port, int iTimeout, byte iValue);

  int SetRT(string sHost, int port, int iTimeout, string sRT);

  int SetRTPlus(string sHost, int port, int iTimeout, string sRTPlus);

  TigerResult GetActiveDataset(string sHost, int port, int iTimeout);

  TigerResult GetInputSource(string sHost, int port, int iTimeout);

  TigerResult GetMPXDeviation(string sHost, int port, int iTimeout);

  TigerResult GetMPXStatus(string sHost, int port, int iTimeout);
}
