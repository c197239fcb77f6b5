using System;

namespace DJProLibrary;

/// <summary>
/// The delegate to manage OnError with exceptions
/// </summary>
public delegate void OnErrorEventHandler(Exception ex);
/// <summary>
/// The delegate to manage OnProgress events
/// </summary>
public delegate void OnProgressHandler(int percentage);
/// <summary>
/// The delegate to manage OnMessage
/// </summary>
public delegate void OnMessageHandler(string text);
/// <summary>
/// The delegate to manage logs
/// </summary>
public delegate void OnLogToFileHandler(TelneRel.Logger.ENUM_LogType eType, string text);
/// <summary>
/// The languages supported by DJProPlus
/// </summary>
public enum Languages
{
	/// <summary>
	/// Automatic is -1 so IT is zero; a stored number depends on this order.
	/// </summary>
	Automatic = -1,
	IT,
	UK,
	FR,
	ES,
	PT,
	PL,
	AR,
	MK,
	CN,
	TH,
	DE,
	KH
}
