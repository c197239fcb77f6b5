/*
 * Signal types; UNDEFINED is 2, between Digital and WordClock, not first.
 */
namespace DJProLibrary.Enumerations;

public enum EnumSignalType
{
	Analog,
	Digital,
	UNDEFINED,
	WordClock,
	ASIO
}
