namespace DJProLibrary.Enumerations;

/// <summary>
/// Unicode handling mode: none, Zero3, or Base64 encoding.
/// </summary>
public enum UnicodeManageMode
{
	None,
	Zero3,
	Base64
}
