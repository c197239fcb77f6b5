using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net.Sockets;
using System.Net;
using System.IO;

using TelneRel.SNMP;
using TelneRel.SNMP.Messaging;
using TelneRel.SNMP.Security;
using System.Threading;
using System.Collections;
using System.Reflection;
using SnmpType = SNMP_TYPE;
using GenericCode = TRAP_GENERIC_CODE;

public abstract class SNMP
{
	#region MIB TYPES
	/// <summary>
	/// The taltavio tech.
	/// </summary>
	public const string TaltavioTech = ".1.3.6.1.4.1.27295";
	/// <summary>
	/// The media logger.
	/// </summary>
	public const string MediaLogger = ".1.3.6.1.4.1.27295.11";
	/// <summary>
	/// The converter.
	/// </summary>
	public const string Converter = ".1.3.6.1.4.1.27295.12";
	/// <summary>
	/// The DML server.
	/// </summary>
	public const string DMLServer = ".1.3.6.1.4.1.27295.11.1";
	/// <summary>
	/// The DML recorder pro.
	/// </summary>
	public const string DMLRecorderPro = ".1.3.6.1.4.1.27295.11.2";
	/// <summary>
	/// The converter studio.
	/// </summary>
	public const string ConverterStudio = ".1.3.6.1.4.1.27295.12.1";
	#endregion

	/// <summary>
	/// Defines position of the byte that holds length of 'community' in 
	/// Get|Set|Trap SNMP packet.
	/// </summary>
	private const int POS_COMMUNITY_LEN = 6;

	private const int POS_VERSION = 4;


	/// <summary>
	/// create GetRequest with given OID 
	/// </summary>
	/// <param name="id">Request Packet Id</param>
	/// <param name="verCode">version 1 for SNMPv2c or 0 for SNMPv1</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Value like .1.3.4.2</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] GetRequest(int id, VersionCode verCode, string community, string mibstring, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		List<Variable> variableToGet1 = new List<Variable>();
		variableToGet1.Add(new Variable(new ObjectIdentifier(mibstring)));

		packetToSend = new GetRequestMessage(id, verCode, new OctetString(community),
												 variableToGet1).ToBytes();
		snmplen = packetToSend.Length;
		variableToGet1 = null;
		return packetToSend;
	}
	/// <summary>
	/// create GetRequest with given OID Array
	/// </summary>
	/// <param name="id">Request Packet Id</param>
	/// <param name="verCode">version 1 for SNMPv2c or 0 for SNMPv1</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Values as a list</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] GetRequests(int id, VersionCode verCode, string community, List<string> mibstring, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		List<Variable> variableToGet1 = new List<Variable>();
		if ( mibstring != null )
		{
		    for ( int i = 0; i < mibstring.Count; i++ )
			variableToGet1.Add(new Variable(new ObjectIdentifier(mibstring[i])));
		}

		packetToSend = new GetRequestMessage(id, verCode, new OctetString(community),
												 variableToGet1).ToBytes();
		snmplen = packetToSend.Length;
		variableToGet1 = null;
		return packetToSend;
	}
	/// <summary>
	/// create GetRequest with given Request Packet Id
	/// </summary>
	/// <param name="id">Request Packet Id</param>
	/// <param name="verCode">version 1 for SNMPv2c or 0 for SNMPv1</param>
	/// <param name="nonRepeat">nondefault non-repeaters value</param>
	/// <param name="maxRepeat">non-default max-repetitions value</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Value like .1.3.4.2</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] GetBulkRequest(int id, VersionCode verCode, int nonRepeat, int maxRepeat, string community, string mibstring, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		List<Variable> variableToGet1 = new List<Variable>();
		variableToGet1.Add(new Variable(new ObjectIdentifier(mibstring)));

		packetToSend = new GetBulkRequestMessage(id, verCode, new OctetString(community), nonRepeat, maxRepeat,
												 variableToGet1).ToBytes();
		snmplen = packetToSend.Length;
		variableToGet1 = null;
		return packetToSend;
	}
	/// <summary>
	/// create GetBulkRequest with random Request Packet Id
	/// </summary>
	/// <param name="nonRepeat">nondefault non-repeaters value</param>
	/// <param name="maxRepeat">non-default max-repetitions value</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Value like .1.3.4.2</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] CreateSMNPBulkRequest(int nonRepeat, int maxRepeat, string community, string mibstring, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		// get random number an create packet
		Random rnd = new Random();
		int id = rnd.Next();
		packetToSend = GetBulkRequest(id, VersionCode.V2, nonRepeat, maxRepeat, community, mibstring, ref snmplen);
		return packetToSend;
	}
	/// <summary>
	/// create SetRequest with given OID
	/// </summary>
	/// <param name="id">Request Packet Id</param>
	/// <param name="verCode">version 1 for SNMPv2c or 0 for SNMPv1</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Value like .1.3.4.2</param>
	/// <param name="setType">Which type of Value to send SNMP_TYPE ( Sequence=48 ) (Integer=2) </param>
	/// <param name="value">byte[] array of the text give the value aligned for setType</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] SetRequest(int id, VersionCode verCode, string community, string mibstring, SNMP_TYPE setType, byte[] value, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		List<Variable> variableToSend = new List<Variable>();
		ISnmpData d = new Null();
		if ( value != null && value.Length > 0 )
		{
			List<byte> arr = new List<byte>();
			arr.Add((byte)setType);
			arr.Add((byte)value.Length);
			arr.AddRange(value);
			d = DataFactory.CreateSnmpData(arr.ToArray());
			arr = null;
		}
		variableToSend.Add(new Variable(new ObjectIdentifier(mibstring), d));

		packetToSend = new SetRequestMessage(id, verCode, new OctetString(community),
												 variableToSend).ToBytes();
		snmplen = packetToSend.Length;
		d = null;
		variableToSend = null;
		return packetToSend;
	}// func

	/// <summary>
	/// create SetRequest with given OID Array
	/// </summary>
	/// <param name="id">Request Packet Id</param>
	/// <param name="verCode">version 1 for SNMPv2c or 0 for SNMPv1</param>
	/// <param name="community">Community value to use</param>
	/// <param name="mibstring">OID Instance Values as a list</param>
	/// <param name="setType">Which type of Value to send SNMP_TYPE ( Sequence=48 ) (Integer=2) </param>
	/// <param name="value">byte[] array of the text give the value aligned for setType</param>
	/// <param name="snmplen">Length of the Created Packet as bytes in sequence</param>
	/// <returns></returns>
	public static byte[] SetRequests(int id, VersionCode verCode, string community, List<string> mibstring, SNMP_TYPE setType, byte[] value, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		List<Variable> variableToSend = new List<Variable>();
		ISnmpData d = new Null();
		if ( value != null && value.Length > 0 )
		{
			List<byte> arr = new List<byte>();
			arr.Add((byte)setType);
			arr.Add((byte)value.Length);
			arr.AddRange(value);
			d = DataFactory.CreateSnmpData(arr.ToArray());
			arr = null;
		}
		if ( mibstring != null )
		{
			for ( int i = 0; i < mibstring.Count; i++ )
			    variableToSend.Add(new Variable(new ObjectIdentifier(mibstring[i]), d));
		}

		packetToSend = new SetRequestMessage(id, verCode, new OctetString(community), variableToSend).ToBytes();
		snmplen = packetToSend.Length;
		d = null;
		variableToSend = null;
		return packetToSend;
	}// func

	/// <summary>
	/// parse received packet after GetRequest packet
	/// </summary>
	/// <param name="reply">received byte array as response</param>
	/// <param name="snmplen">SNMP Version 1 or 2 ( use VersionCode)</param>
	/// <param name="vars">Variables class (fill by MIB and its Values)</param>
	/// <returns>bool - parse is ok</returns>
	public static bool ParseMessages(byte[] reply, int snmplen, out List<SNMP_VARIABLE> vars)
	{
		vars = new List<SNMP_VARIABLE>();
		bool ret = false;
		if ( reply == null ) return ret;
		IList<ISnmpMessage> msgs = MessageFactory.ParseMessages(reply, 0, snmplen, new UserRegistry());
		if ( msgs == null ) return ret;
		if ( msgs.Count == 0 ) return ret;
		foreach ( ISnmpMessage msg in msgs )
		{
			if ( msg == null ) continue;
			if ( msg.Scope == null ) continue;
			if ( msg.Scope.Pdu == null ) continue;
			if ( msg.Scope.Pdu.ErrorIndex != Integer32.Zero ) continue;

			if ( msg.Scope.Pdu.Variables == null ) continue;
			// get variables
			foreach ( Variable v in msg.Scope.Pdu.Variables )
			{
				if ( v == null ) continue;
				if ( v.Id == null ) continue;
				if ( v.Data == null ) continue;

				vars.Add(new SNMP_VARIABLE(v.Id.ToString(), v.Data.TypeCode, v.Data.GetBytes()));
				ret = true;
			}// foreach ( Variable v in msg.Scope.Pdu.Variables )
		}// foreach ( ISnmpMessage msg in msgs )
		msgs = null;
		return ret;
	}// func


	#region REQ CREATION WITH VALUE

	/// <summary>
	/// create high level client request
	/// </summary>
	/// <param name="request">SNMP Request Packet Type (GetRequest|SetRequest)</param>
	/// <param name="community">Community value use for verification</param>
	/// <param name="mibstring">OID Value ( .1.3.4.2.3.4 )</param>
	/// <param name="setType">SetRequest value type ( integer|sequence ... )</param>
	/// <param name="value">Value in Hex like ( 3A61629A0, byte[] 0x3a,0x61 ...) </param>
	/// <param name="snmplen">Len of the Created packet</param>
	/// <returns></returns>
	public static byte[] CreateSMNPRequest(SNMP_TYPE request, string community, string mibstring, SNMP_TYPE setType, byte[] value, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		// get a new seed value
		Random rnd = new Random();
		int id = rnd.Next();

		switch ( request )
		{
			case SNMP_TYPE.GetRequest:
				packetToSend = GetRequest(id, VersionCode.V1, community, mibstring, ref snmplen);
				break;
			case SNMP_TYPE.SetRequest:
				packetToSend = SetRequest(id, VersionCode.V1, community, mibstring, setType, value, ref snmplen);
				break;
			case SNMP_TYPE.GetBulkRequestPdu:
				packetToSend = GetBulkRequest(id, VersionCode.V2, 0, 32, community, mibstring, ref snmplen);
				break;
		}
		return packetToSend;
	}// func


	/// <summary>
	/// create high level versioned client request
	/// </summary>
	/// <param name="request">SNMP Request Packet Type (GetRequest|SetRequest)</param>
	/// <param name="nonrepeat">nondefault non-repeaters value for GetBulkRequest</param>
	/// <param name="maxrepeat">non-default max-repetitions value for GetBulkRequest</param>
	/// <param name="community">Community value use for verification</param>
	/// <param name="mibstring">OID Value( [0]:.1.3.4.2.3.4 )</param>
	/// <param name="setType">SetRequest value type ( integer|sequence ... )</param>
	/// <param name="value">Value in Hex like ( 3A61629A0, byte[] 0x3a,0x61 ...) </param>
	/// <param name="snmplen">Len of the Created packet</param>
	/// <returns></returns>
	public static byte[] CreateV2SMNPRequest(SNMP_TYPE request, int nonrepeat, int maxrepeat, string community, List<string> mibstring, SNMP_TYPE setType, byte[] value, ref int snmplen)
	{
		byte[] packetToSend = new byte[1024];
		snmplen = 0;
		// get a new seed value
		Random rnd = new Random();
		int id = rnd.Next();

		switch ( request )
		{
			case SNMP_TYPE.GetRequest:
				packetToSend = GetRequests(id, VersionCode.V2, community, mibstring, ref snmplen);
				break;
			case SNMP_TYPE.SetRequest:
				packetToSend = SetRequests(id, VersionCode.V2, community, mibstring, setType, value, ref snmplen);
				break;
			case SNMP_TYPE.GetBulkRequestPdu:
				packetToSend = GetBulkRequest(id, VersionCode.V2, nonrepeat, maxrepeat, community, (mibstring != null && mibstring.Count > 0) ? mibstring[0] : string.Empty, ref snmplen);
				break;
		}
		return packetToSend;
	}// func

	#endregion

	/// <summary>
	/// create TrapV2 timeStamp from given Date.now
	/// </summary>
	/// <param name="utcFrom"></param>
	/// <returns></returns>
	public static uint GetTrapTimeStamp(DateTime utcFrom)
	{
		if ( utcFrom > DateTime.UtcNow ) utcFrom = DateTime.UtcNow;
		return (uint)(DateTime.UtcNow.Subtract(utcFrom).TotalMilliseconds / 10);
	}// func

	#region REQ CREATION NO VALUE

	/// <summary>
	/// create high level client request
	/// </summary>
	/// <param name="request">SNMP Request Packet Type (GetRequest|SetRequest)</param>
	/// <param name="community">Community value use for verification</param>
	/// <param name="mibstring">OID Value ( .1.3.4.2.3.4 )</param>
	/// <param name="snmplen">Packet Len of the created Request</param>
	/// <returns></returns>
	public static byte[] CreateSMNPRequest(SNMP_TYPE request, string community, string mibstring, ref int snmplen)
	{
		SNMP_TYPE type = SNMP_TYPE.Null;
		byte[] value = null;
		return CreateSMNPRequest(request, community, mibstring, type, value, ref snmplen);
	}// func

	#endregion

	#region SET-GET

	/// <summary>
	/// Write Packet Set
	/// </summary>
	/// <param name="request"></param>
	/// <param name="host">Host Address</param>
	/// <param name="iPort">Port ( default 162 )</param>
	/// <param name="community">Community to use</param>
	/// <param name="mibstring">OID Instance ( .1.3.6.2 )</param>
	/// <param name="type">SNMP_TYPE ( integer, sequence ... )</param>
	/// <param name="value">Value to write (hex or byte[])</param>
	/// <param name="iTimeout">default 5000</param>
	/// <returns></returns>
	public static SNMP_PACKET set(SNMP_TYPE request, string host, int iPort, string community, string mibstring, SNMP_TYPE type, byte[] value, int iTimeout)
	{
		byte[] packetToSend = new byte[1024];
		byte[] answer = new byte[1024];
		int snmpLen = 0;
		try
		{
			packetToSend = CreateSMNPRequest(request, community, mibstring, type, value, ref snmpLen);
			answer = Send(host, iPort, packetToSend, snmpLen, iTimeout);
			if ( answer[0] == 0xff )
				return GetNullPacket();

			return GetPacket(answer);
		}
		catch
		{
			return GetNullPacket();
		}
	}// func

	/// <summary>
	/// Write Packet Set
	/// </summary>
	/// <param name="request"></param>
	/// <param name="host">Host Address</param>
	/// <param name="iPort">Port ( default 162 )</param>
	/// <param name="community">Community to use</param>
	/// <param name="mibstring">OID Instance ( .1.3.6.2 )</param>
	/// <param name="type">SNMP_TYPE ( integer, sequence ... )</param>
	/// <param name="value">Value to write (hex or byte[])</param>
	/// <returns></returns>
	public static SNMP_PACKET set(SNMP_TYPE request, string host, int iPort, string community, string mibstring, SNMP_TYPE type, byte[] value)
	{
		return set(request, host, iPort, community, mibstring, type, value, 5000);
	}//func

	/// <summary>
	/// Read packet Get
	/// </summary>
	/// <param name="request"></param>
	/// <param name="host">Host Address</param>
	/// <param name="iPort">Port ( default 162 )</param>
	/// <param name="community">Community to use</param>
	/// <param name="mibstring">OID Instance ( .1.3.6.2 )</param>
	/// <param name="iTimeout">default 5000</param>
	/// <returns></returns>
	public static SNMP_PACKET get(SNMP_TYPE request, string host, int iPort, string community, string mibstring, int iTimeout)
	{
		byte[] packetToSend = new byte[1024];
		byte[] answer = new byte[1024];
		int snmpLen = 0;
		try
		{
			packetToSend = CreateSMNPRequest(request, community, mibstring, ref snmpLen);
			answer = Send(host, iPort, packetToSend, snmpLen, iTimeout);

			if ( answer[0] == 0xff )
				return GetNullPacket();

			return GetPacket(answer);
		}
		catch
		{
			return GetNullPacket();
		}
	}// func


	/// <summary>
	/// Read packet Get
	/// </summary>
	/// <param name="request"></param>
	/// <param name="host">Host Address</param>
	/// <param name="iPort">Port ( default 162 )</param>
	/// <param name="community">Community to use</param>
	/// <param name="mibstring">OID Instance ( .1.3.6.2 )</param>
	/// <returns></returns>
	public static SNMP_PACKET get(SNMP_TYPE request, string host, int iPort, string community, string mibstring)
	{
		return get(request, host, iPort, community, mibstring, 5000);
	}// func

	/// <summary>
	/// return empty packet
	/// </summary>
	/// <returns></returns>
	private static SNMP_PACKET GetNullPacket()
	{
		return new SNMP_PACKET() { 
			AnswerLength = 0, 
			ErrorIndex = -1, 
			ErrorStatus = -1, 
			Variables = new List<SNMP_VARIABLE>(), 
			Version = -1, 
			Trap = SNMP_TRAP.Null() 
		};
	}// func


	/// <summary>
	/// create SNMP_PACKET from reply bytes of SNMP Packet
	/// </summary>
	/// <param name="answer"></param>
	/// <returns></returns>
	public static SNMP_PACKET GetPacket(byte[] answer)
	{
		SNMP_PACKET sp = GetNullPacket();
		sp.AnswerLength = answer[1];
		if ( sp.AnswerLength > 0x80 )
		{
			int val = answer[1] % 0x80;
			switch ( val )
			{
				case 0x01:
					/* ok */
					sp.AnswerLength = answer[2];
					sp.AnswerLength++;

					break;
				case 0x02:
					/* ok */
					sp.AnswerLength = ( answer[2] << 8 ) + answer[3];
					sp.AnswerLength = sp.AnswerLength + 2;
					break;
				case 0x03:
					/* ok */
					sp.AnswerLength = ( answer[2] << 16 ) + ( answer[3] << 8 ) + answer[4];
					sp.AnswerLength = sp.AnswerLength + 3;
					break;
			}
		}
		sp.AnswerLength = sp.AnswerLength + 2;

		IList<ISnmpMessage> msgs = MessageFactory.ParseMessages(answer, 0, sp.AnswerLength, new UserRegistry());
		if ( msgs == null ) return sp;
		if ( msgs.Count == 0 ) return sp;
		ResponseMessage rsp = msgs[0] as ResponseMessage;
		msgs = null;
		if ( rsp == null ) return sp;

		sp.Version = (int)rsp.Version;
		sp.ErrorIndex = rsp.ErrorIndex;
		sp.ErrorStatus = (int)rsp.ErrorStatus;
		if ( rsp.Parameters != null )
			if ( rsp.Parameters.UserName != null ) sp.Community = rsp.Parameters.UserName.ToString();

		if ( rsp.Scope != null )
			if ( rsp.Scope.Pdu != null )
				if ( rsp.Scope.Pdu.Variables != null )
				{
					sp.Variables = new List<SNMP_VARIABLE>();
					for ( int i = 0; i < rsp.Scope.Pdu.Variables.Count; i++ )
					{
						sp.Type = rsp.Scope.Pdu.TypeCode;
						sp.RequestId = rsp.Scope.Pdu.RequestId.ToInt32();
						Variable v = rsp.Scope.Pdu.Variables[i];
						if ( v == null ) continue;
						if ( v.Id == null ) continue;
						if ( v.Data == null ) continue;

						sp.Variables.Add(new SNMP_VARIABLE(v.Id.ToString(), v.Id.GetBytes(), v.Data.TypeCode, v.Data.GetBytes()));
						v = null;
					}
				}
		rsp = null;
		return sp;
	}// func

	/// <summary>
	/// create SNMP_PACKET from answer bytes of SNMP Packet ( SetRequest|GetRequest )
	/// </summary>
	/// <param name="answer">gelen packet</param>
	/// <returns>sp</returns>
	public static SNMP_PACKET ParsePacket(byte[] answer)
	{
		SNMP_PACKET sp = GetNullPacket();
		sp.AnswerLength = answer[1];
		if ( sp.AnswerLength > 0x80 )
		{
			int val = answer[1] % 0x80;
			switch ( val )
			{
				case 0x01:
					/* ok */
					sp.AnswerLength = answer[2];
					sp.AnswerLength++;

					break;
				case 0x02:
					/* ok */
					sp.AnswerLength = ( answer[2] << 8 ) + answer[3];
					sp.AnswerLength = sp.AnswerLength + 2;
					break;
				case 0x03:
					/* ok */
					sp.AnswerLength = ( answer[2] << 16 ) + ( answer[3] << 8 ) + answer[4];
					sp.AnswerLength = sp.AnswerLength + 3;
					break;
			}
		}
		sp.AnswerLength = sp.AnswerLength + 2;

		IList<ISnmpMessage> msgs = MessageFactory.ParseMessages(answer, 0, sp.AnswerLength, new UserRegistry());
		if ( msgs == null ) return sp;
		if ( msgs.Count == 0 ) return sp;
		ISnmpMessage rsp = msgs[0];
		msgs = null;
		if ( rsp == null ) return sp;

		sp.Version = (int)rsp.Version;

		if ( rsp.Parameters != null )
			if ( rsp.Parameters.UserName != null ) sp.Community = rsp.Parameters.UserName.ToString();

		if ( rsp.Scope != null )
			if ( rsp.Scope.Pdu != null )
				if ( rsp.Scope.Pdu.Variables != null )
				{
					// SetRequest|GetRequest
					ISnmpPdu pdu = rsp.Scope.Pdu;
					sp.Type = pdu.TypeCode;
					if ( pdu.RequestId != null ) sp.RequestId = pdu.RequestId.ToInt32();
					if ( pdu.ErrorStatus != null ) sp.ErrorStatus = pdu.ErrorStatus.ToInt32();
					if ( pdu.ErrorIndex != null ) sp.ErrorIndex = pdu.ErrorIndex.ToInt32();

					sp.Variables = new List<SNMP_VARIABLE>();
					for ( int i = 0; i < pdu.Variables.Count; i++ )
					{
						Variable v = pdu.Variables[i];
						if ( v == null ) continue;
						if ( v.Id == null ) continue;
						if ( v.Data == null ) continue;

						sp.Variables.Add(new SNMP_VARIABLE(v.Id.ToString(), v.Id.GetBytes(), v.Data.TypeCode, v.Data.GetBytes()));
						v = null;
					}// for
					pdu = null;

				}
		rsp = null;

		return sp;
	}// func


	/// <summary>
	/// create SNMP Trap Message from SNMP Trap Packet
	/// </summary>
	/// <param name="answer">trap packet</param>
	/// <returns>SNMP_PACKET</returns>
	public static SNMP_PACKET GetTrap(byte[] answer)
	{
		SNMP_PACKET sp = GetNullPacket();
		if ( answer == null || answer.Length < 2 ) return sp;
		sp.AnswerLength = answer[1];
		if ( sp.AnswerLength > 0x80 ) sp.AnswerLength = answer[2];
		sp.AnswerLength = sp.AnswerLength + 2;

		IList<ISnmpMessage> msgs = MessageFactory.ParseMessages(answer, 0, answer.Length, new UserRegistry());
		if ( msgs == null ) return sp;
		if ( msgs.Count == 0 ) return sp;
		ISnmpMessage rsp = msgs[0];
		msgs = null;
		if ( rsp == null ) return sp;

		sp.Version = (int)rsp.Version;
		sp.ErrorIndex = 0;
		sp.ErrorStatus = 0;
		if ( rsp.Scope != null )
			if ( rsp.Scope.Pdu != null )
				sp.Type = rsp.Scope.Pdu.TypeCode;

		if ( rsp.Version == VersionCode.V1 )
		{
			TrapV1Message tm = rsp as TrapV1Message;
			if ( tm == null ) return sp;

			sp.Trap = new SNMP_TRAP(
				  tm.TimeStamp,
				  tm.Enterprise.ToString(),
				  tm.Specific, tm.Generic,
				  new List<SNMP_VARIABLE>(), tm.Community.ToString()
			);
			tm = null;
		}
		else if ( rsp.Version == VersionCode.V2 | rsp.Version == VersionCode.V3 )
		{
			TrapV2Message tm = rsp as TrapV2Message;
			if ( tm != null )
				sp.Trap = new SNMP_TRAP(
					 tm.TimeStamp,
					 tm.Enterprise.ToString()
				);
			tm = null;
			InformRequestMessage info = rsp as InformRequestMessage;
			if ( info != null )
				sp.Trap = new SNMP_TRAP(
					 info.TimeStamp,
					 info.Enterprise.ToString()
			);
			info = null;
		}

		if ( rsp.Parameters != null )
			if ( rsp.Parameters.UserName != null ) sp.Community = rsp.Parameters.UserName.ToString();

		if ( rsp.Scope != null )
			if ( rsp.Scope.Pdu != null )
			{
				if ( rsp.Scope.Pdu.Variables != null && rsp.Scope.Pdu.Variables.Count > 0 )
				{
					sp.Type = rsp.Scope.Pdu.TypeCode;

					for ( int i = 0, max=rsp.Scope.Pdu.Variables.Count; i < max; i++ )
					{
						Variable v = rsp.Scope.Pdu.Variables[i];
						if ( v == null ) continue;
						if ( v.Id == null ) continue;
						if ( v.Data == null ) continue;

						sp.Trap.Variables.Add(new SNMP_VARIABLE(v.Id.ToString(), v.Id.GetBytes(), v.Data.TypeCode, v.Data.GetBytes()));
						v = null;
					}
				}
			}
		rsp = null;
		return sp;
	}// func

	/// <summary>
	/// Is SNMP Trap Packet ?
	/// </summary>
	/// <param name="answer"></param>
	public static bool IsTrap(byte[] answer)
	{
		bool ret = false;
		if ( answer == null || answer.Length < 2 ) return ret;
		IList<ISnmpMessage> msgs = MessageFactory.ParseMessages(answer, 0, answer.Length, new UserRegistry());
		if ( msgs == null ) return ret;
		if ( msgs.Count == 0 ) return ret;
		ISnmpMessage rsp = msgs[0];
		msgs = null;
		if ( rsp == null ) return ret;

		ret = rsp.Version == VersionCode.V1 || rsp.Version == VersionCode.V2 || rsp.Version == VersionCode.V3;
		return ret;
	}// func

	/// <summary>
	/// send a prepared trap message to given receiver
	/// </summary>
	/// <param name="message">message to send</param>
	/// <param name="receiver">receiver address and port</param>
	/// <returns></returns>
	public static bool SendTrap(ISnmpMessage message, IPEndPoint receiver)
	{
		bool ret = false;
		if ( message == null ) return ret;
		if ( receiver == null ) return ret;

		try
		{
			message.Send(receiver);
			ret = true;
		}
		catch ( Exception e )
		{
			Console.WriteLine(e);
			ret = false;
		}
		return ret;
	}// func

	/// <summary>
	/// send general trap message to given address
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <param name="mibstring">instance of OID</param>
	/// <param name="iPort">port</param>
	/// <param name="community">community name</param>
	/// <param name="genericCode">generic code</param>
	/// <param name="specificType">result</param>
	/// <param name="timeStamp">to identify sent time</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion, string mibstring, int iPort, string community, GenericCode genericCode, int specificType, uint timeStamp)
	{
		bool ret = false;
		if ( iPort <= 0 ) return ret;
		if ( string.IsNullOrEmpty(community) ) return ret;
		if ( string.IsNullOrEmpty(mibstring) ) return ret;

		try
		{
			List<Variable> value = new List<Variable>();
			if ( vars != null )
				foreach ( SNMP_VARIABLE v in vars )
				{
					if ( v.Value == null ) continue;
					if ( v.OID == null ) continue;
					Variable var = new Variable(new ObjectIdentifier(v.CommandOID), SnmpDataFactory(v.Type, v.Value));
					if ( var != null ) value.Add(var);
				}
			IPAddress server = IPAddress.Loopback;
			if ( !string.IsNullOrEmpty(host) ) server = IPAddress.Parse(host);
			if ( trapVersion == VersionCode.V1 )
				Messenger.SendTrapV1(new IPEndPoint(server, iPort), IPAddress.Loopback,
									new OctetString(community), new ObjectIdentifier(mibstring),
					genericCode, specificType, timeStamp, value);
			else if ( trapVersion == VersionCode.V2 )
				Messenger.SendTrapV2(0, VersionCode.V2, new IPEndPoint(server, iPort),
					new OctetString(community), new ObjectIdentifier(mibstring), timeStamp, value);
			else
				Messenger.SendInform(0, VersionCode.V2, new IPEndPoint(server, iPort), new OctetString(community),
												new ObjectIdentifier(mibstring), timeStamp, value, 2000, null, null);
			ret = true;
		}
		catch ( Exception e )
		{
			Console.WriteLine(e);
			ret = false;
		}
		return ret;
	}// func

	/// <summary>
	/// send general trap message to given address
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <param name="mibstring">instance of OID</param>
	/// <param name="iPort">port</param>
	/// <param name="community">community name</param>
	/// <param name="genericCode">generic code</param>
	/// <param name="specificType">result</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion, string mibstring, int iPort, string community, GenericCode genericCode, int specificType)
	{
		return SendTrap(host, vars, trapVersion, mibstring, iPort, community, genericCode, specificType, 0);
	}// func

	/// <summary>
	/// general trap message to given address whit defaults
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <param name="mibstring">instance of OID</param>
	/// <param name="iPort">port</param>
	/// <param name="community">community name</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion, string mibstring, int iPort, string community)
	{
		return SendTrap(host, vars, trapVersion, mibstring, iPort, community, GenericCode.ColdStart, 0);
	}// func

	/// <summary>
	/// general trap message to given address whit defaults
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <param name="mibstring">instance of OID</param>
	/// <param name="iPort">port</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion, string mibstring, int iPort)
	{
		string community = "public";
		return SendTrap(host, vars, trapVersion, mibstring, iPort, community);
	}// func

	/// <summary>
	/// general trap message to given address whit defaults
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <param name="mibstring">instance of OID</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion, string mibstring)
	{
		int iPort = 162;
		return SendTrap(host, vars, trapVersion, mibstring, iPort);
	}// func

	/// <summary>
	/// general trap message to given address whit defaults
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <param name="trapVersion">version requested</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars, VersionCode trapVersion)
	{
		string mibString = ".1.3.6";
		return SendTrap(host, vars, trapVersion, mibString);
	}// func

	/// <summary>
	/// general trap message to given address whit defaults
	/// </summary>
	/// <param name="host"></param>
	/// <param name="vars">variables that should be sent to notify given problem</param>
	/// <returns></returns>
	public static bool SendTrap(string host, List<SNMP_VARIABLE> vars)
	{
		VersionCode trapVersion = VersionCode.V1;

		return SendTrap(host, vars, trapVersion);
	}// func

	#endregion

	#region SEND
	/// <summary>
	/// Send bytes of a snmp packet given address
	/// </summary>
	/// <param name="host">IP Address</param>
	/// <param name="port">Port</param>
	/// <param name="packetToSend">Byte array to send</param>
	/// <param name="snmpLen">Len of the packet</param>
	/// <returns></returns>
	public static byte[] Send(string host, int port, byte[] packetToSend, int snmpLen)
	{
		int iTimeout = 5000;
		return Send(host, port, packetToSend, snmpLen, iTimeout);
	}// func

	/// <summary>
	/// Send bytes of a snmp packet given address
	/// </summary>
	/// <param name="host">IP Address</param>
	/// <param name="port">Port</param>
	/// <param name="packetToSend">Byte array to send</param>
	/// <param name="snmpLen">Len of the packet</param>
	/// <param name="iTimeout">Timeout for Send and Receive options</param>
	/// <returns></returns>
	public static void SendNoWait(string host, int port, byte[] packetToSend, int snmpLen, int iTimeout)
	{
		byte[] answer = new byte[1024];
		Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
		s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, iTimeout);


		if ( port <= 0 || string.IsNullOrEmpty(host) ) { s.Close(); return; }

		IPEndPoint ipe = new IPEndPoint(IPAddress.Parse(host), port);
		EndPoint ep = (EndPoint)ipe;
		Int32 sent = 0;
		sent = s.SendTo(packetToSend, snmpLen, SocketFlags.None, ipe);
		s.Close();
	}// func

	/// <summary>
	/// Send bytes of a snmp packet given address
	/// </summary>
	/// <param name="host">IP Address</param>
	/// <param name="port">Port</param>
	/// <param name="packetToSend">Byte array to send</param>
	/// <param name="snmpLen">Len of the packet</param>
	/// <param name="iTimeout">Timeout for Send and Receive options</param>
	/// <returns></returns>
	public static byte[] Send(string host, int port, byte[] packetToSend, int snmpLen, int iTimeout)
	{
		byte[] answer = new byte[1024];
		Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
		s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, iTimeout);

		if ( port <= 0 || string.IsNullOrEmpty(host) )
		{
			s.Close();
			answer[0] = 0xFF;
			return answer;
		}

		IPEndPoint ipe = new IPEndPoint(IPAddress.Parse(host), port);
		EndPoint ep = (EndPoint)ipe;

		Int32 sent = 0;
		sent = s.SendTo(packetToSend, snmpLen, SocketFlags.None, ipe);
		Thread.Sleep(10);
		try
		{
			int recv = s.ReceiveFrom(answer, ref ep);
		}
		catch
		{
			answer[0] = 0xFF;
		}
		s.Close();
		return answer;
	}// func


	/// <summary>
	/// Send bytes of a snmp packet given address, not wait
	/// </summary>
	/// <param name="host">IP Address</param>
	/// <param name="port">Port</param>
	/// <param name="packetToSend">Byte array to send</param>
	/// <param name="snmpLen">Len of the packet</param>
	/// <returns></returns>
	public static int SendAsync(string host, int port, byte[] packetToSend, int snmpLen)
	{
		int iTimeout = 5000;
		return SendAsync(host, port, packetToSend, snmpLen, iTimeout);
	}// func

	/// <summary>
	/// Send bytes of a snmp packet given address not wait
	/// </summary>
	/// <param name="host">IP Address</param>
	/// <param name="port">Port</param>
	/// <param name="packetToSend">Byte array to send</param>
	/// <param name="snmpLen">Len of the packet</param>
	/// <param name="iTimeout">Timeout for Send and Receive options</param>
	/// <returns></returns>
	public static int SendAsync(string host, int port, byte[] packetToSend, int snmpLen, int iTimeout)
	{
		byte[] answer = new byte[1024];
		Socket s = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
		s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, iTimeout);


		if ( port <= 0 || string.IsNullOrEmpty(host) ) { s.Close(); return 0; }

		IPEndPoint ipe = new IPEndPoint(IPAddress.Parse(host), port);
		EndPoint ep = (EndPoint)ipe;
		Int32 sent = 0;
		sent = s.SendTo(packetToSend, snmpLen, SocketFlags.None, ipe);
		s.Close();
		return sent;
	}// func
	#endregion

	/// <summary>
	/// String data type give the String equivalent of byte[] array  data type
	/// </summary>
	/// <param name="e">SNMP_TYPE</param>
	/// <param name="value"></param>
	/// <returns></returns>
	public static string GetStringFromValue(SNMP_TYPE e, byte[] value)
	{
		ISnmpData data = SnmpDataFactory(e, value);
		string s = string.Empty;
		if ( data != null )
			s = data.ToString();
		data = null;
		return s;
	}// func

	/// <summary>
	/// byte[] array  data type give the equivalent of String data type
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	public static byte[] GetValueFromString(SNMP_TYPE e, string value)
	{
		return ByteDataFactory(e, value);
	}// func
	/// <summary>
	/// enum all members of given class to get their OID and Type
	/// </summary>
	/// <param name="sourceClass"></param>
	/// <returns></returns>
	private static void GetAllOID(ref Dictionary<string, SNMP_TYPE> dict, object sourceClass, string sPrefixOID, Type objType)
	{
		if ( dict == null ) dict = new Dictionary<string, SNMP_TYPE>();
		if ( sourceClass == null ) return;
		if ( objType == null ) return;

		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return;

		foreach ( PropertyInfo pi in pInfo )
		{
			MibOIDAttribute[] mibAtt = pi.GetCustomAttributes(typeof(MibOIDAttribute), false) as MibOIDAttribute[];
			if ( mibAtt == null || mibAtt.Length == 0 ) continue;
			if ( pi == null || pi.PropertyType == null ) continue;
			object att = pi.GetValue(sourceClass, null);
			if ( att == null ) continue;

			IDictionary hashTable = att as IDictionary;
			Type dictInfo = null;
			object dictValue = null;
			if ( hashTable != null )
			{
				dictInfo = hashTable.GetType().GetGenericArguments()[1];
				dictValue = Activator.CreateInstance(dictInfo);
			}

			if ( mibAtt.Length > 0 && pi.CanRead && pi.CanWrite )
			{
				object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
				if ( types == null || types.Length == 0 ) continue;
				MibTypeAttribute type = types[0] as MibTypeAttribute;
				if ( type == null ) continue;

				// order change to see nicely
				mibAtt = mibAtt.OrderBy(x => x.IsPartial ? sPrefixOID + x.OID : x.OID ).ToArray();

				for ( int i = 0; i < mibAtt.Length; i++ )
				{
					// get partial oid
					string sOID = (mibAtt[i].IsPartial ? sPrefixOID + mibAtt[i].OID : mibAtt[i].OID);

					// get type
					SNMP_TYPE sType = type.Type;
					if ( sType != SNMP_TYPE.Null && sType != SNMP_TYPE.Sequence ) sOID += ".0";

					KeyValuePair<string, SNMP_TYPE> pair = new KeyValuePair<string, SNMP_TYPE>(sOID, sType);
					if ( !dict.ContainsKey(pair.Key) ) dict.Add(pair.Key, pair.Value);

					if ( hashTable != null )
					{
						sType = GetOIDType(sOID, dictValue, dictInfo);
						foreach ( DictionaryEntry phash in hashTable )
						{
							if ( phash.Value == null ) continue;
							string parameterOID =
							sOID + "." + (phash.Key == null ? string.Empty : phash.Key.ToString());

							KeyValuePair<string, SNMP_TYPE> pair2 = new KeyValuePair<string, SNMP_TYPE>(parameterOID, sType);
							if ( !dict.ContainsKey(pair2.Key) ) dict.Add(pair2.Key, pair2.Value);
						}// foreach
					}// if ( hashTable != null )
				}// for
			}// if ( mibAtt.Length > 0 && pi.CanRead && pi.CanWrite )

			if ( hashTable == null )
				GetAllOID(ref dict, att, sPrefixOID, att.GetType());
			dictValue = null;
		}// foreach
	}// func

	/// <summary>
	/// get type of given oid from given class ( stops on first match )
	/// </summary>
	/// <param name="sOID"></param>
	/// <param name="value"></param>
	/// <param name="objType"></param>
	/// <returns></returns>
	private static SNMP_TYPE GetOIDType(string sOID, object value, Type objType)
	{
		SNMP_TYPE ret = SNMP_TYPE.Null;
		if ( value == null ) return ret;

		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return ret;
		foreach ( PropertyInfo pi in pInfo )
		{
			if ( pi == null || pi.PropertyType == null ) continue;
			object[] mibAttribs = pi.GetCustomAttributes(typeof(MibOIDAttribute), false);
			if ( mibAttribs == null || mibAttribs.Length == 0 ) continue;
			if ( mibAttribs.Length > 0 && pi.CanRead && pi.CanWrite )
			{
				object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
				if ( types == null || types.Length == 0 ) continue;
				MibTypeAttribute type = types[0] as MibTypeAttribute;
				if ( type == null ) continue;
				for ( int i = 0; i < mibAttribs.Length; i++ )
				{
					string mib = ((MibOIDAttribute)mibAttribs[i]).OID;
					if ( string.IsNullOrEmpty(mib) ) continue;
					if ( string.Compare(mib, sOID) != 0 ) continue;

					// change direct for sized object RECORD
					ret = type.Type;
					return ret;
				}// for
			}// if ( mibAttribs.Length > 0 && pi.CanRead && pi.CanWrite )
			mibAttribs = null;
		}// foreach
		pInfo = null;
		return ret;
	}// func

	/// <summary>
	/// create the next OID for the given ( if sOID doesn't exist in given class, give first useful)
	/// </summary>
	/// <param name="entry">current value</param>
	/// <param name="sourceClass">class to search</param>
	/// <returns></returns>
	private static string GetNextOID(string entry, object sourceClass, string sPrefixOID)
	{

		string ret = entry;
		if ( string.IsNullOrEmpty(entry) ) return ret;
		if ( sourceClass == null ) return ret;
		Dictionary<string, SNMP_TYPE> dict = new Dictionary<string, SNMP_TYPE>();
		// get all OID + TYPE info
		GetAllOID(ref dict, sourceClass, sPrefixOID, sourceClass.GetType());
		if ( dict == null ) return ret;

		// loop ( an OID the class doesn't hold, as a subtree, starts at the first useful one )
		bool blMatched = !dict.ContainsKey(entry);
		foreach ( KeyValuePair<string, SNMP_TYPE> pair in dict )
		{
			if ( !blMatched && string.Compare(pair.Key, entry) != 0 ) continue;

			if ( !blMatched ) blMatched = true;
			else // bir sonraki then to break
			{
				// if sequence ignore
				SNMP_TYPE sType = pair.Value;
				if ( sType == SNMP_TYPE.Null | sType == SNMP_TYPE.Sequence ) continue;
				ret = pair.Key;
				break;
			}
		}// foreach


		dict = null;
		return ret;
	}// func
	/// <summary>
	/// check sOID has 0 representation at last index
	/// </summary>
	/// <param name="sOID"></param>
	/// <returns></returns>
	private static bool CheckOIDRowZero(string sOID)
	{
		int val = GetRowOID(sOID);
		return val == 0;
	}// func

	/// <summary>
	/// It extract Row value and remove a 'row.0' part
	/// </summary>
	/// <param name="sOID"></param>
	/// <returns></returns>
	private static string GetOIDWithoutRow(string sOID)
	{
		string ret = string.Empty;
		if ( string.IsNullOrEmpty(sOID) ) return ret;

		int pos = sOID.LastIndexOf(".");
		if ( pos < 0 ) return ret;

		ret = sOID.Remove(pos);
		return ret;

	}// func

	/// <summary>
	/// get row value
	/// </summary>
	/// <param name="sOID"></param>
	/// <returns></returns>
	private static int GetRowOID(string sOID)
	{
		int val = -1;
		if ( string.IsNullOrEmpty(sOID) ) return val;
		int pos = sOID.LastIndexOf(".");
		if ( pos < 0 ) return val;
		val = Convert.ToInt32(sOID.Substring(pos + 1, sOID.Length - pos - 1));
		return val;
	}// func

	/// <summary>
	/// get a variable from the given OID
	/// </summary>
	/// <param name="sOID">oid</param>
	/// <returns></returns>
	public static SNMP_VARIABLE GetVariableFromOID(string sOID, object sourceClass, string sPrefixOID)
	{
		SNMP_VARIABLE variable = SNMP_VARIABLE.Null();
		string sCompareOID = sOID;
		// check row index part is exist
		if ( CheckOIDRowZero(sCompareOID) ) sCompareOID = GetOIDWithoutRow(sOID);
		variable = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, sPrefixOID);
		return variable;
	}// func

	/// <summary>
	/// get a variable from the given OID
	/// </summary>
	/// <param name="sOID">oid</param>
	/// <returns></returns>
	public static SNMP_VARIABLE GetVariableFromOID(string sOID, object sourceClass)
	{
		return GetVariableFromOID(sOID, sourceClass, string.Empty);
	}// func

	/// <summary>
	/// reply get request to host as response message
	/// </summary>
	public static ResponseMessage GetResponse(SNMP_PACKET packet, object sourceClass, Encoding enc, string sPrefixOID)
	{
		ResponseMessage msg = null;
		if ( sourceClass == null ) return msg;
		if ( packet.Version == 0 && packet.ErrorIndex > 0 ) return msg;
		if ( packet.Version == 0 && packet.ErrorStatus > 0 ) return msg;
		if ( string.IsNullOrEmpty(packet.Community) ) return msg;
		if ( packet.Variables == null ) return msg;

		var props = new List<Variable>();
		ErrorCode errorCode = ErrorCode.NoError;
		int errorIndex = 0;

		for ( int i = 0; i < packet.Variables.Count; i++ )
		{
			SNMP_VARIABLE v = packet.Variables[i];
			if ( v.IsNull() ) continue;
			// try to find this variable
			string sOID = v.CommandOID;
			if ( string.IsNullOrEmpty(sOID) ) continue;

			SNMP_VARIABLE res = SNMP_VARIABLE.Null();
			string sCompareOID = sOID;
			
			if ( packet.Type == SNMP_TYPE.GetRequest )
			
			{
				if ( CheckOIDRowZero(sCompareOID) )
					sCompareOID = GetOIDWithoutRow(sOID);

				res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, sPrefixOID, enc);
			}
			else if ( packet.Type == SNMP_TYPE.GetNextRequestPdu )
			{
				SNMP_TYPE sType = GetOIDType(sCompareOID, sourceClass, sourceClass.GetType());
				string oid = GetNextOID(sCompareOID, sourceClass, sPrefixOID);
				if ( CheckOIDRowZero(oid) ) sCompareOID = GetOIDWithoutRow(oid);
				else if ( sType == SNMP_TYPE.Null || sType == SNMP_TYPE.Sequence ) sCompareOID = oid;

				res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, oid, sPrefixOID, enc);
			}
			else if ( packet.Type == SNMP_TYPE.SetRequest )
			{
				if ( CheckOIDRowZero(sCompareOID) )
					sCompareOID = GetOIDWithoutRow(sOID);

				res = SetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, v.Value, sPrefixOID, enc);
			}
			else if ( packet.Type == SNMP_TYPE.GetBulkRequestPdu )
			{
				// characterized by ErrorIndex
				// try to filter
				int iMax = packet.ErrorIndex;
				int iCnt = 0;
				string curOID = sOID;
				string tmpOID = string.Empty;
				while ( iCnt < iMax )
				{
					string oid = GetNextOID(curOID, sourceClass, sPrefixOID);
					if ( CheckOIDRowZero(oid) ) sCompareOID = GetOIDWithoutRow(oid);
					if ( string.IsNullOrEmpty(tmpOID) ) tmpOID = oid;
					if ( CheckOIDRowZero(tmpOID) ) tmpOID = GetOIDWithoutRow(tmpOID);

					// hata mesajı geliyor
					// say 2. adımda dön
					if ( !oid.StartsWith(GetOIDWithoutRow(tmpOID)) )
					{
						break;
					}// if ( !oid.StartsWith(GetOIDWithoutRow(tmpOID)) )
					res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, oid, sPrefixOID, enc);
					// gelmeyince çık
					if ( res.IsNull() ) break;
					// atama başarılıysa
					Variable propVal = GetVariableFromSnmpVariable(res);
					if ( propVal == null )
					{
						errorCode = ErrorCode.InconsistentValue;
						errorIndex = (int)errorCode;
						break;
					}

					props.Add(propVal);

					iCnt++;
					curOID = oid;
				}// while
				// bu kısım hiçbir zaman çalışmayacak
				break;
			}
			if ( res.IsNull() )
			{
				errorCode = ErrorCode.NoSuchName;
				errorIndex = (int)errorCode;
				break;
			}
			// set if
			Variable prop = GetVariableFromSnmpVariable(res);
			if ( prop == null )
			{
				errorCode = ErrorCode.InconsistentValue;
				errorIndex = (int)errorCode;
				continue;
			}

			props.Add(prop);
		}// for

		msg = new ResponseMessage(packet.RequestId, (VersionCode)packet.Version, new OctetString(packet.Community), errorCode, errorIndex, props);
		props = null;
		return msg;
	}// func

	/// <summary>
	/// reply get request to host as response message
	/// </summary>
	public static ResponseMessage GetResponse(SNMP_PACKET packet, object sourceClass, Encoding enc)
	{
		return GetResponse(packet, sourceClass, enc, string.Empty);
	}// func

	/// <summary>
	/// reply get request to host
	/// </summary>
	public static ResponseMessage GetResponse(SNMP_PACKET packet, object sourceClass, string sPrefixOID)
	{
		ResponseMessage msg = null;
		if ( sourceClass == null ) return msg;
		if ( packet.Version == 0 && packet.ErrorIndex > 0 ) return msg;
		if ( packet.Version == 0 && packet.ErrorStatus > 0 ) return msg;
		if ( string.IsNullOrEmpty(packet.Community) ) return msg;
		if ( packet.Variables == null ) return msg;

		var props = new List<Variable>();
		ErrorCode errorCode = ErrorCode.NoError;
		int errorIndex = 0;

		for ( int i = 0; i < packet.Variables.Count; i++ )
		{
			SNMP_VARIABLE v = packet.Variables[i];
			if ( v.IsNull() ) continue;
			// try to find this variable
			string sOID = v.CommandOID;
			if ( string.IsNullOrEmpty(sOID) ) continue;
			SNMP_VARIABLE res = SNMP_VARIABLE.Null();

			string sCompareOID = sOID;
			if ( packet.Type == SNMP_TYPE.GetRequest )
			{
				if ( CheckOIDRowZero(sCompareOID) )
					sCompareOID = GetOIDWithoutRow(sOID);
				res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, sPrefixOID);
			}
			else if ( packet.Type == SNMP_TYPE.GetNextRequestPdu )
			{
				SNMP_TYPE sType = GetOIDType(sCompareOID, sourceClass, sourceClass.GetType());
				string oid = GetNextOID(sOID, sourceClass, sPrefixOID);
				if ( CheckOIDRowZero(oid) ) sCompareOID = GetOIDWithoutRow(oid);
				else if ( sType == SNMP_TYPE.Null || sType == SNMP_TYPE.Sequence )  sCompareOID = oid;

				res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, oid, sPrefixOID);
			}
			else if ( packet.Type == SNMP_TYPE.SetRequest )
			{
				if ( CheckOIDRowZero(sCompareOID) )
					sCompareOID = GetOIDWithoutRow(sOID);

				res = SetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, v.Value, sPrefixOID);
			}
			else if ( packet.Type == SNMP_TYPE.GetBulkRequestPdu )
			{
				// characterized by ErrorIndex
				// try to filter
				int iMax = packet.ErrorIndex;
				int iCnt = 0;
				string curOID = sOID;
				string tmpOID = string.Empty;
				while ( iCnt < iMax )
				{
					string oid = GetNextOID(curOID, sourceClass, sPrefixOID);
					if ( CheckOIDRowZero(oid) )  sCompareOID = GetOIDWithoutRow(oid);
					if ( string.IsNullOrEmpty(tmpOID) ) tmpOID = oid;
					if ( CheckOIDRowZero(tmpOID) ) tmpOID = GetOIDWithoutRow(tmpOID);
					// hata mesajı geliyor
					// say 2. adımda dön
					if ( !oid.StartsWith(GetOIDWithoutRow(tmpOID)) ) break;
					res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, oid, sPrefixOID);
					// gelmeyince çık
					if ( res.IsNull() ) break;

					Variable propVal = GetVariableFromSnmpVariable(res);
					if ( propVal == null )
					{
						errorCode = ErrorCode.InconsistentValue;
						errorIndex = (int)errorCode;
						break;
					}

					props.Add(propVal);

					iCnt++;
					curOID = oid;
				}// while
				// bu kısım hiçbir zaman çalışmayacak
				break;
			}
			if ( res.IsNull() )
			{
				errorCode = ErrorCode.NoSuchName;
				errorIndex = (int)errorCode;
				continue;
			}

			// set if
			Variable prop = GetVariableFromSnmpVariable(res);
			if ( prop == null )
			{
				errorCode = ErrorCode.InconsistentValue;
				errorIndex = (int)errorCode;
				break;
			}
			props.Add(prop);
		}// for

		msg = new ResponseMessage(packet.RequestId, (VersionCode)packet.Version, new OctetString(packet.Community), errorCode, errorIndex, props);
		props = null;
		return msg;
	}// func

	/// <summary>
	/// reply get request to host
	/// </summary>
	public static ResponseMessage GetResponse(SNMP_PACKET packet, object sourceClass)
	{
		return GetResponse(packet, sourceClass, string.Empty);
	}// func

	/// <summary>
	/// get a reply as packet bytes for given class and exceptions
	/// error  index and status and community, varbind errors excluding sets
	/// </summary>
	/// <param name="packet"></param>
	/// <param name="sourceClass"></param>
	/// <param name="sPrefixOID"></param>
	/// <returns></returns>
	public static byte[] ReplyGet(SNMP_PACKET packet, object sourceClass, string sPrefixOID)
	{
		byte[] ret = null;
		if ( sourceClass == null ) return ret;
		if ( packet.ErrorIndex > 0 ) return ret;
		if ( packet.ErrorStatus > 0 ) return ret;
		if ( string.IsNullOrEmpty(packet.Community) ) return ret;
		if ( packet.Variables == null ) return ret;

		var props = new List<Variable>();
		ErrorCode errorCode = ErrorCode.NoError;
		int errorIndex = 0;

		ResponseMessage msg;
		for ( int i = 0; i < packet.Variables.Count; i++ )
		{
			SNMP_VARIABLE v = packet.Variables[i];
			if ( v.IsNull() ) continue;
			// try to find this variable
			string sOID = v.CommandOID;
			if ( string.IsNullOrEmpty(sOID) ) continue;

			string sCompareOID = sOID;
			if ( CheckOIDRowZero(sCompareOID) ) sCompareOID = GetOIDWithoutRow(sOID);
			SNMP_VARIABLE res = GetVariableFromAttribute(ref sourceClass, sourceClass.GetType(), sCompareOID, sOID, sPrefixOID);
			if ( res.IsNull() )
			{
				errorCode = ErrorCode.NoSuchName;
				errorIndex = (int)errorCode;
				continue;
			}

			// set if
			Variable prop = GetVariableFromSnmpVariable(res);
			if ( prop == null )
			{
				errorCode = ErrorCode.InconsistentValue;
				errorIndex = (int)errorCode;
				break;
			}
			props.Add(prop);
		}// for
		msg = new ResponseMessage(packet.RequestId, (VersionCode)packet.Version, new OctetString(packet.Community), errorCode, errorIndex, props);
		props = null;

		ret = msg.ToBytes();
		msg = null;
		return ret;
	}// func

	/// <summary>
	/// get a reply as packet bytes for given class and exceptions
	/// error  index and status and community, varbind errors excluding sets
	/// </summary>
	/// <param name="packet"></param>
	/// <param name="sourceClass"></param>
	/// <returns></returns>
	public static byte[] ReplyGet(SNMP_PACKET packet, object sourceClass)
	{
		return ReplyGet(packet, sourceClass, string.Empty);
	}// func

	#region SNMP Format Creation Tools ( see SNMPBrowser test funcs. )
	/// <summary>
	/// get a date string that is suitable for the SNMP request from given date
	/// </summary>
	/// <param name="dt"></param>
	/// <returns></returns>
	public static string GetDateAndTimeFromDateTime(DateTime dt, Encoding enc)
	{
		// one character a byte, so the 11 bytes come back whatever the system's encoding
		if ( enc == null ) enc = Encoding.GetEncoding(28591);

		byte[] b = new byte[11];
		// 2 byte
		b[0] = (byte)(dt.Year >> 8);
		b[1] = (byte)(dt.Year & 0xFF);
		// 1 byte
		b[2] = (byte)dt.Month;
		//1 byte
		b[3] = (byte)dt.Day;
		//1 byte
		b[4] = (byte)dt.Hour;
		//1 byte
		b[5] = (byte)dt.Minute;
		//1 byte
		b[6] = (byte)dt.Second;
		//1 byte
		b[7] = (byte)(dt.Millisecond / 100);
		// 2 bytes
		TimeSpan span = TimeZoneInfo.Local.BaseUtcOffset;
		// sign
		if ( span.Hours < 0 ) b[8] = (byte)'-';
		else b[8] = (byte)'+';
		//1 byte
		b[9] = (byte)System.Math.Abs(span.Hours);
		b[10] = (byte)span.Minutes;

		return enc.GetString(b);
	}// func

	/// <summary>
	/// get a date string that is suitable for the SNMP request from given date
	/// </summary>
	/// <param name="dt"></param>
	/// <returns></returns>
	public static string GetDateAndTimeFromDateTime(DateTime dt)
	{
		return GetDateAndTimeFromDateTime(dt, null);
	}// func

	/// <summary>
	/// get a datetime from given string that is suitable for the snmp formatted 
	/// octecstring that was taken from the request packet informations
	/// </summary>
	/// <param name="value"></param>
	/// <returns></returns>
	public static DateTime GetDateTimeFromOctetString(string value, Encoding enc)
	{
		DateTime ret = DateTime.MinValue;
		if ( string.IsNullOrEmpty(value) ) return ret;
		// one character a byte, so the 11 bytes come back whatever the system's encoding
		if ( enc == null ) enc = Encoding.GetEncoding(28591);
		byte[] arr = enc.GetBytes(value);
		if ( arr == null || arr.Length != 11 ) return ret;
		try
		{
			ret = new DateTime((arr[0] << 8) + arr[1], (int)arr[2], (int)arr[3], (int)arr[4], (int)arr[5], (int)arr[6], arr[7] * 100);
		}
		catch
		{
			ret = DateTime.MinValue;
		}
		return ret;
	}// func

	/// <summary>
	/// get a datetime from given string that is suitable for the snmp formatted 
	/// octecstring that was taken from the request packet informations
	/// </summary>
	/// <param name="value"></param>
	/// <returns></returns>
	public static DateTime GetDateTimeFromOctetString(string value)
	{
		return GetDateTimeFromOctetString(value, null);
	}// func

	/// <summary>
	/// get a unicode string from given byte[] taken from snmp variable
	/// </summary>
	/// <param name="value"></param>
	/// <param name="enc"></param>
	/// <returns></returns>
	public static string GetStringFromBytes(byte[] value, Encoding enc)
	{
		if ( value == null ) return string.Empty;
		return Convert.ToString(ObjectDataFactory(SnmpType.OctetString, value, enc));
	}// func
	/// <summary>
	/// get a unicode string from given byte[] taken from snmp variable
	/// </summary>
	/// <param name="value"></param>
	/// <returns></returns>
	public static string GetStringFromBytes(byte[] value)
	{
		if ( value == null ) return string.Empty;
		return Convert.ToString(ObjectDataFactory(SnmpType.OctetString, value));
	}// func

	#endregion

	#region INTERNAL FUNCTIONS

	/// <summary>
	/// find a variable within a class and set its value to given byte[] array
	/// </summary>
	/// <param name="sourceClass"></param>
	/// <param name="objType"></param>
	/// <param name="sCompareOID"></param>
	/// <param name="sOID"></param>
	/// <param name="setValue"></param>
	/// <param name="sPrefixOID"></param>
	/// <param name="enc"></param>
	/// <returns></returns>
	private static SNMP_VARIABLE SetVariableFromAttribute(ref object sourceClass, Type objType, string sCompareOID, string sOID, byte[] setValue, string sPrefixOID, Encoding enc)
	{
		SNMP_VARIABLE variable = SNMP_VARIABLE.Null();

		if ( sourceClass == null ) return variable;
		if ( string.IsNullOrEmpty(sOID) ) return variable;
		if ( objType == null ) return variable;
		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return variable;

		foreach ( PropertyInfo pi in pInfo )
		{
			if ( pi == null || pi.PropertyType == null ) continue;
			object[] mibAtt = pi.GetCustomAttributes(typeof(MibOIDAttribute), false);
			if ( mibAtt == null || mibAtt.Length == 0 ) continue;

			object att = pi.GetValue(sourceClass, null);

			IDictionary hashTable = att as IDictionary;
			if ( hashTable != null )
			{
				int val = GetRowOID(sOID);
				if ( hashTable == null && !hashTable.Contains(val) ) continue;
				object entry = hashTable[val];
				if ( entry == null ) continue;
				hashTable = null;
				// cut a '.0'
				string sChangeOID = GetOIDWithoutRow(sOID);
				variable = SetVariableFromAttribute(ref entry, entry.GetType(), sChangeOID, sOID, setValue, sPrefixOID, enc);
				entry = null;
				if ( !variable.IsNull() ) break;
			}
			else
			{
				for ( int i = 0; i < mibAtt.Length; i++ )
				{
					MibOIDAttribute att2 = mibAtt[i] as MibOIDAttribute;
					if ( att2 == null ) continue;
					string sOIDtemp = att2.IsPartial ? sPrefixOID + att2.OID : att2.OID;
					if ( string.Compare(sCompareOID, sOIDtemp) != 0 )
					{
						object att1 = pi.GetValue(sourceClass, null);
						variable = SetVariableFromAttribute(ref att1, pi.PropertyType, sCompareOID, sOID, setValue, sPrefixOID, enc);
						att1 = null;
						if ( !variable.IsNull() ) break;
						continue;
					}
					// check whether property can be exported
					object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
					if ( types == null || types.Length != 1 ) break;
					MibTypeAttribute type = types[0] as MibTypeAttribute;
					object[] access = pi.GetCustomAttributes(typeof(MibAccessAttribute), false);
					if ( access == null || access.Length != 1 ) break;
					MibAccessAttribute acc = access[0] as MibAccessAttribute;
					if ( acc.Access == SNMP_ACCESS.Read ) break;
					acc = null;
					// get 2 byte[] conversion from byte[]
					// decide sType
					SnmpType sType = type.Type;
					object byteVal = null;
					try
					{
						byteVal = ObjectDataFactory(sType, setValue, enc);
						pi.SetValue(sourceClass, byteVal, null);
					}
					catch
					{
						break;
					}
					variable = new SNMP_VARIABLE(sOID, type.Type, ByteDataFactory(sType, byteVal, enc));
					type = null;
					if ( !variable.IsNull() ) break;
				}// for
			}
			mibAtt = null;
			if ( !variable.IsNull() ) break;
		}// foreach

		pInfo = null;
		return variable;
	}// func
	/// <summary>
	/// find a variable within a class and set its value to given byte[] array
	/// </summary>
	/// <param name="sourceClass"></param>
	/// <param name="objType"></param>
	/// <param name="sCompareOID"></param>
	/// <param name="sOID"></param>
	/// <param name="setValue"></param>
	/// <param name="sPrefixOID"></param>
	/// <returns></returns>
	private static SNMP_VARIABLE SetVariableFromAttribute(ref object sourceClass, Type objType, string sCompareOID, string sOID, byte[] setValue, string sPrefixOID)
	{
		SNMP_VARIABLE variable = SNMP_VARIABLE.Null();

		if ( sourceClass == null ) return variable;
		if ( string.IsNullOrEmpty(sOID) ) return variable;
		if ( objType == null ) return variable;
		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return variable;

		foreach ( PropertyInfo pi in pInfo )
		{
			if ( pi == null || pi.PropertyType == null ) continue;
			object[] mibAtt = pi.GetCustomAttributes(typeof(MibOIDAttribute), false);
			if ( mibAtt == null || mibAtt.Length == 0 ) continue;

			object att = pi.GetValue(sourceClass, null);

			IDictionary hashTable = att as IDictionary;
			if ( hashTable != null )
			{
				int val = GetRowOID(sOID);
				if ( hashTable == null && !hashTable.Contains(val) ) continue;
				object entry = hashTable[val];
				if ( entry == null ) continue;
				hashTable = null;
				// cut a '.0'
				string sChangeOID = GetOIDWithoutRow(sOID);
				variable = SetVariableFromAttribute(ref entry, entry.GetType(), sChangeOID, sOID, setValue, sPrefixOID);
				entry = null;
				if ( !variable.IsNull() ) break;
			}
			else
			{
				for ( int i = 0; i < mibAtt.Length; i++ )
				{
					MibOIDAttribute att2 = mibAtt[i] as MibOIDAttribute;
					if ( att2 == null ) continue;
					string sOIDtemp = att2.IsPartial ? sPrefixOID + att2.OID : att2.OID;
					if ( string.Compare(sCompareOID, sOIDtemp) != 0 )
					{
						object att1 = pi.GetValue(sourceClass, null);
						variable = SetVariableFromAttribute(ref att1, pi.PropertyType, sCompareOID, sOID, setValue, sPrefixOID);
						att1 = null;
						if ( !variable.IsNull() ) break;
						continue;
					}
					// check whether property can be exported
					object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
					if ( types == null || types.Length != 1 ) break;
					MibTypeAttribute type = types[0] as MibTypeAttribute;
					object[] access = pi.GetCustomAttributes(typeof(MibAccessAttribute), false);
					if ( access == null || access.Length != 1 ) break;
					MibAccessAttribute acc = access[0] as MibAccessAttribute;
					if ( acc.Access == SNMP_ACCESS.Read ) break;
					acc = null;
					// get 2 byte[] conversion from byte[]
					SnmpType sType = type.Type;
					object byteVal = null;
					try
					{
						byteVal = ObjectDataFactory(sType, setValue);
						pi.SetValue(sourceClass, byteVal, null);
					}
					catch
					{
						break;
					}

					variable = new SNMP_VARIABLE(sOID, type.Type, ByteDataFactory(sType, byteVal));
					type = null;
					if ( !variable.IsNull() ) break;
				}// for
			}
			mibAtt = null;
			if ( !variable.IsNull() ) break;
		}// foreach

		pInfo = null;
		return variable;
	}// func

	/// <summary>
	/// get Variable from SNMP_VARIABLE
	/// </summary>
	/// <param name="v"></param>
	/// <returns></returns>
	private static Variable GetVariableFromSnmpVariable(SNMP_VARIABLE v)
	{
		Variable propVal = null;
		if ( v.IsNull() ) return propVal;
		SnmpType sType = v.Type;
		ISnmpData val = SnmpDataFactory(sType, v.Value);
		if ( val == null ) return propVal;
		propVal = new Variable(new ObjectIdentifier(v.CommandOID), val);
		val = null;

		return propVal;
	}// func

	/// <summary>
	/// find a variable within a class
	/// </summary>
	/// <param name="sourceClass"></param>
	/// <param name="objType"></param>
	/// <param name="sCompareOID"></param>
	/// <param name="sOID"></param>
	/// <param name="sPrefixOID"></param>
	/// <param name="enc"></param>
	/// <returns></returns>
	private static SNMP_VARIABLE GetVariableFromAttribute(ref object sourceClass, Type objType, string sCompareOID, string sOID, string sPrefixOID, Encoding enc)
	{
		SNMP_VARIABLE variable = SNMP_VARIABLE.Null();
		if ( sourceClass == null ) return variable;
		if ( string.IsNullOrEmpty(sOID) ) return variable;
		if ( objType == null ) return variable;
		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return variable;

		foreach ( PropertyInfo pi in pInfo )
		{
			if ( pi == null || pi.PropertyType == null ) continue;
			object[] mibAtt = pi.GetCustomAttributes(typeof(MibOIDAttribute), false);
			if ( mibAtt == null || mibAtt.Length == 0 ) continue;

			object att = pi.GetValue(sourceClass, null);

			IDictionary hashTable = att as IDictionary;
			if ( hashTable != null )
			{
				int val = GetRowOID(sOID);
				if ( hashTable == null && !hashTable.Contains(val) ) continue;
				object entry = hashTable[val];
				if ( entry == null ) continue;
				hashTable = null;
				// cut a '.0'
				string sChangeOID = GetOIDWithoutRow(sOID);
				variable = GetVariableFromAttribute(ref entry, entry.GetType(), sChangeOID, sOID, sPrefixOID, enc);
				entry = null;
				if ( !variable.IsNull() ) break;
			}
			else
			{
				for ( int i = 0; i < mibAtt.Length; i++ )
				{
					MibOIDAttribute att2 = mibAtt[i] as MibOIDAttribute;
					if ( att2 == null ) continue;
					string sOIDtemp = att2.IsPartial ? sPrefixOID + att2.OID : att2.OID;
					if ( string.Compare(sCompareOID, sOIDtemp) != 0 )
					{
						object att1 = pi.GetValue(sourceClass, null);
						variable = GetVariableFromAttribute(ref att1, pi.PropertyType, sCompareOID, sOID, sPrefixOID, enc);
						att1 = null;
						if ( !variable.IsNull() ) break;
						continue;
					}
					// check whether property can be exported
					object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
					if ( types == null || types.Length != 1 ) break;
					MibTypeAttribute type = types[0] as MibTypeAttribute;
					object val = pi.GetValue(sourceClass, null);

					SnmpType sType = type.Type;
					variable = new SNMP_VARIABLE(sOID, type.Type, ByteDataFactory(sType, val, enc));
					type = null;
					if ( !variable.IsNull() ) break;
				}// for
			}
			mibAtt = null;
			if ( !variable.IsNull() ) break;
		}// foreach

		pInfo = null;
		return variable;
	}// func
	/// <summary>
	/// find a variable within a class
	/// </summary>
	/// <param name="sourceClass"></param>
	/// <param name="objType"></param>
	/// <param name="sCompareOID"></param>
	/// <param name="sOID"></param>
	/// <param name="sPrefixOID"></param>
	/// <returns></returns>
	private static SNMP_VARIABLE GetVariableFromAttribute(ref object sourceClass, Type objType, string sCompareOID, string sOID, string sPrefixOID)
	{
		SNMP_VARIABLE variable = SNMP_VARIABLE.Null();
		if ( sourceClass == null ) return variable;
		if ( string.IsNullOrEmpty(sOID) ) return variable;
		if ( objType == null ) return variable;
		PropertyInfo[] pInfo = objType.GetProperties();
		if ( pInfo == null ) return variable;

		foreach ( PropertyInfo pi in pInfo )
		{
			if ( pi == null || pi.PropertyType == null ) continue;
			object[] mibAtt = pi.GetCustomAttributes(typeof(MibOIDAttribute), false);
			if ( mibAtt == null || mibAtt.Length == 0 ) continue;

			object att = pi.GetValue(sourceClass, null);

			IDictionary hashTable = att as IDictionary;
			if ( hashTable != null )
			{
				int val = GetRowOID(sOID);
				if ( hashTable == null && !hashTable.Contains(val) ) continue;
				object entry = hashTable[val];
				if ( entry == null ) continue;
				hashTable = null;
				// cut a '.0'
				string sChangeOID = GetOIDWithoutRow(sOID);
				variable = GetVariableFromAttribute(ref entry, entry.GetType(), sChangeOID, sOID, sPrefixOID);
				entry = null;
				if ( !variable.IsNull() ) break;
			}
			else
			{
				for ( int i = 0; i < mibAtt.Length; i++ )
				{
					MibOIDAttribute att2 = mibAtt[i] as MibOIDAttribute;
					if ( att2 == null ) continue;
					string sOIDtemp = att2.IsPartial ? sPrefixOID + att2.OID : att2.OID;
					if ( string.Compare(sCompareOID, sOIDtemp) != 0 )
					{
						object att1 = pi.GetValue(sourceClass, null);
						variable = GetVariableFromAttribute(ref att1, pi.PropertyType, sCompareOID, sOID, sPrefixOID);
						att1 = null;
						if ( !variable.IsNull() ) break;
						continue;
					}
					// check whether property can be exported
					object[] types = pi.GetCustomAttributes(typeof(MibTypeAttribute), false);
					if ( types == null || types.Length != 1 ) break;
					MibTypeAttribute type = types[0] as MibTypeAttribute;
					object val = pi.GetValue(sourceClass, null);
					SnmpType sType = type.Type;
					variable = new SNMP_VARIABLE(sOID, type.Type, ByteDataFactory(sType, val));
					type = null;
					if ( !variable.IsNull() ) break;
				}// for
			}
			mibAtt = null;
			if ( !variable.IsNull() ) break;
		}// foreach

		pInfo = null;
		return variable;
	}// func

	/// <summary>
	/// create 2 byte[] from given value
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	private static byte[] ByteDataFactory(SnmpType e, object value, Encoding enc)
	{
		byte[] ret = null;

		if ( e == SnmpType.OctetString )
			ret = new OctetString(Convert.ToString(value), enc).GetBytes();
		else if ( e == SnmpType.Counter32 )
			ret = new Counter32((uint)value).GetBytes();
		else if ( e == SnmpType.Counter64 )
			ret = new Counter64((ulong)value).GetBytes();
		else if ( e == SnmpType.Gauge32 )
			ret = new Gauge32((uint)value).GetBytes();
		else if ( e == SnmpType.Opaque )
			ret = new Opaque((byte[])value).GetBytes();
		else if ( e == SnmpType.TimeTicks )
			ret = new TimeTicks((TimeSpan)value).GetBytes();
		else if ( e == SnmpType.Integer32 )
			ret = new Integer32(Convert.ToInt32(value)).GetBytes();
		else if ( e == SnmpType.IPAddress )
			ret = new IP(IPAddress.Parse(Convert.ToString(value))).GetBytes();
		else if ( e == SnmpType.Null )
			ret = new Null().GetBytes();
		else
			ret = null; //exception later

		return ret;
	}// func

	/// <summary>
	/// create 2 byte[] from given value
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	private static byte[] ByteDataFactory(SnmpType e, object value)
	{
		byte[] ret = null;

		if ( e == SnmpType.OctetString )
			ret = new OctetString(Convert.ToString(value)).GetBytes();
		else if ( e == SnmpType.Counter32 )
			ret = new Counter32(Convert.ToUInt32(value)).GetBytes();
		else if ( e == SnmpType.Counter64 )
			ret = new Counter64(Convert.ToUInt64(value)).GetBytes();
		else if ( e == SnmpType.Gauge32 )
			ret = new Gauge32(Convert.ToUInt32(value)).GetBytes();
		else if ( e == SnmpType.Opaque )
			ret = new Opaque((byte[])value).GetBytes();
		else if ( e == SnmpType.TimeTicks )
			ret = new TimeTicks((TimeSpan)value).GetBytes();
		else if ( e == SnmpType.Integer32 )
			ret = new Integer32(Convert.ToInt32(value)).GetBytes();
		else if ( e == SnmpType.IPAddress )
			ret = new IP(IPAddress.Parse(Convert.ToString(value))).GetBytes();
		else if ( e == SnmpType.Null )
			ret = new Null().GetBytes();
		else
			ret = null; //exception later

		return ret;
	}// func

	/// <summary>
	/// create 2 ISnmpData value from given byte[]
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	private static ISnmpData SnmpDataFactory(SnmpType e, byte[] value)
	{
		ISnmpData ret = null;
		if ( e == SnmpType.OctetString )
			ret = new OctetString(value);
		else if ( e == SnmpType.Counter32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter32(value.Length, ms);
			}
		}
		else if ( e == SnmpType.Counter64 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter64(value.Length, ms);
			}
		}
		else if ( e == SnmpType.Gauge32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Gauge32(value.Length, ms);
			}
		}
		else if ( e == SnmpType.Opaque )
			ret = new Opaque(value);
		else if ( e == SnmpType.TimeTicks )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new TimeTicks(value.Length, ms);
			}
		}
		else if ( e == SnmpType.Integer32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Integer32(value.Length, ms);
			}
		}
		else if ( e == SnmpType.IPAddress )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new IP(value.Length, ms);
			}
		}
		else if ( e == SnmpType.Null )
			ret = new Null();
		else
			ret = null; // exception

		return ret;
	}// func

	/// <summary>
	/// create 2 object value from given byte[]
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	private static object ObjectDataFactory(SnmpType e, byte[] value, Encoding enc)
	{
		object ret = null;
		if ( e == SnmpType.OctetString )
		{
			string s = enc.GetString(value);
			ret = new OctetString(s, enc).ToString();
		}
		else if ( e == SnmpType.Counter32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter32(value.Length, ms).ToUInt32();
			}
		}
		else if ( e == SnmpType.Counter64 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter64(value.Length, ms).ToUInt64();
			}
		}
		else if ( e == SnmpType.Gauge32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Gauge32(value.Length, ms).ToUInt32();
			}
		}
		else if ( e == SnmpType.Opaque )
			ret = new Opaque(value).ToString();
		else if ( e == SnmpType.TimeTicks )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new TimeTicks(value.Length, ms).ToTimeSpan();
			}
		}
		else if ( e == SnmpType.Integer32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Integer32(value.Length, ms).ToInt32();
			}
		}
		else if ( e == SnmpType.IPAddress )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new IP(value.Length, ms).ToIPAddress();
			}
		}
		else if ( e == SnmpType.Null )
			ret = new Null().ToString();
		else
			ret = null; // exception

		return ret;
	}// func

	/// <summary>
	/// create 2 object value from given byte[]
	/// </summary>
	/// <param name="e"></param>
	/// <param name="value"></param>
	/// <returns></returns>
	private static object ObjectDataFactory(SnmpType e, byte[] value)
	{
		object ret = null;
		if ( e == SnmpType.OctetString )
			ret = new OctetString(value).ToString();
		else if ( e == SnmpType.Counter32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter32(value.Length, ms).ToUInt32();
			}
		}
		else if ( e == SnmpType.Counter64 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Counter64(value.Length, ms).ToUInt64();
			}
		}
		else if ( e == SnmpType.Gauge32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Gauge32(value.Length, ms).ToUInt32();
			}
		}
		else if ( e == SnmpType.Opaque )
			ret = new Opaque(value).ToString();
		else if ( e == SnmpType.TimeTicks )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new TimeTicks(value.Length, ms).ToTimeSpan();
			}
		}
		else if ( e == SnmpType.Integer32 )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new Integer32(value.Length, ms).ToInt32();
			}
		}
		else if ( e == SnmpType.IPAddress )
		{
			using ( MemoryStream ms = new MemoryStream(value) )
			{
				ret = new IP(value.Length, ms).ToIPAddress();
			}
		}
		else if ( e == SnmpType.Null )
			ret = new Null().ToString();
		else
			ret = null; // exception

		return ret;
	}// func

	/// <summary>
	/// byte sıradan şeyleri alıp Sıradan IP ye dönüştüriyor
	/// </summary>
	/// <param name="sIp"></param>
	/// <returns></returns>
	private static byte[] GetIPByte(string sIp)
	{
		byte[] ip = new byte[4];
		string[] ipSplitted = sIp.Split('.');
		for ( int i = 0; i <= 3; i++ )
			ip[i] = Convert.ToByte(Convert.ToInt16(ipSplitted[i]));

		return ip;
	}// func

	/// <summary>
	/// create a next mib string for given OID value of incoming packet
	/// </summary>
	/// <param name="mibin"></param>
	/// <returns></returns>
	private static string getnextMIB(byte[] mibin)
	{
		string mib = "1.3";
		int a = mibin[1 + 5];
		int snmplen = 1 + 5 + a + 17;
		int mibl = mibin[snmplen] - 1;
		snmplen += 2;
		int tmpi;
		for ( int i = snmplen; i < (snmplen + mibl); i++ )
		{
			tmpi = Convert.ToInt16(mibin[i]);
			if ( tmpi > 0x80 )
			{
				tmpi = ( tmpi / 0x80 ) * 0x80;
				tmpi = tmpi + Convert.ToInt16(mibin[i + 1]);
				i++;
			}
			mib = mib + "." + tmpi.ToString();
		}
		return mib;
	}// func
	#endregion

}
