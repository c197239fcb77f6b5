namespace DJProLibrary.Enumerations;

/// <summary>
/// Five voice-over placement rules, with NoOver last at 4.
/// </summary>
public enum EnumVoiceOver
{
	AlwaysEndOnTheIntro,
	WithBaseOrSilence,
	AlwaysBetweenTwoSongs,
	VoiceTrack,
	NoOver
}
