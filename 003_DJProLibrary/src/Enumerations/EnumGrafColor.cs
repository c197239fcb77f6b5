/*
 * Color slots for a graph; None is 0 and the others follow from 1.
 */
namespace DJProLibrary.Enumerations;

public enum EnumGrafColor
{
	None,
	ColorBackground,
	ColorWave,
	ColorLimit,
	ColorPeak,
	ColorPlay,
	ColorDB
}
