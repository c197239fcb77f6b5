namespace DJProLibrary.Enumerations;

/// <summary>
/// Duplicate check setting: off, log only, or log plus a message.
/// </summary>
public enum FindDuplicateMode
{
	Disable,
	Log,
	LogAndMessage
}
