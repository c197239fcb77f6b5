namespace DJProLibrary.Enumerations;

/// <summary>
/// When changes take effect; Unknown is the zero default.
/// </summary>
public enum EnumUpdateMode
{
	Unknown,
	ChangesImmediatelyAvailable,
	PressUpdateButton,
	RestartOnair
}
