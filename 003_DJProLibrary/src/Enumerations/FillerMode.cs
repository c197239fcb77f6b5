namespace DJProLibrary.Enumerations;

/// <summary>
/// Audio and video filler modes, from None at 0 to RemoveAV at 5.
/// </summary>
public enum FillerMode
{
	None,
	OnlyAudio,
	OnlyVideoSeparated,
	OnlyVideoReplaced,
	AudioAndVideo,
	RemoveAV
}
