namespace DJProLibrary.Enumerations;

/// <summary>
/// Type codes: Other through AudioFile run from -3 to 13, then AutomationForSchedule is 15, Comand
/// is 19, and Cat20 to Cat30 equal their numbers.
/// </summary>
public enum EnumTypeDjjprg
{
	Other = -3,
	Unknown,
	EmptyItem,
	Sequence,
	Advertising,
	VoiceTrack,
	TimeSignal,
	Program,
	Song,
	Jingle,
	Newscast,
	Liner,
	ExternalCommand,
	Artist,
	Note,
	Base,
	AudioFile,
	AutomationForSchedule = 15,
	Comand = 19,
	Cat20 = 20,
	Cat21 = 21,
	Cat22 = 22,
	Cat23 = 23,
	Cat24 = 24,
	Cat25 = 25,
	Cat26 = 26,
	Cat27 = 27,
	Cat28 = 28,
	Cat29 = 29,
	Cat30 = 30
}
