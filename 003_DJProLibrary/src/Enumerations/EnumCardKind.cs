/*
 * Card backend kinds, with NotInitialized at -1 so Audiologic starts at 0.
 */
namespace DJProLibrary.Enumerations;

public enum EnumCardKind
{
	NotInitialized = -1,
	Audiologic,
	Digigram,
	NCT,
	XAudio,
	DirectX,
	FFMpeg,
	BASS
}
