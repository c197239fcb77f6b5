namespace DJProLibrary.Enumerations;

/// <summary>
/// INI kinds, with Other at -1 so ONAIR is 0.
/// </summary>
public enum INIType
{
	Other = -1,
	ONAIR,
	DJSplit,
	ViewLOG
}
