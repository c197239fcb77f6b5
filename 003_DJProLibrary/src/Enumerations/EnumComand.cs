/*
 * Command codes with explicit values that are not declared in numeric order; ENABLE_MONITOR_IN and
 * DISABLE_MONITOR_IN use low values, 32 and 34.
 */
namespace DJProLibrary.Enumerations;

public enum EnumComand
{
	ONAIR_AUTOMATIC = 822,
	ONAIR_MANUAL = 823,
	ADVERTISING_AUTOMATIC = 820,
	ADVERTISING_MANUAL = 821,
	STOP_ONAIR = 898,
	START_ONAIR = 899,
	END_RUNNING_COMMAND = 890,
	STOP_AND_MONITOR_IN = 901,
	ENABLE_MONITOR_IN = 32,
	DISABLE_MONITOR_IN = 34,
	START_ONAIR_SELECTIVE = 999,
	DISABLE_MULTI_IO_RECEPTION = 800,
	ENABLE_MULTI_IO_RECEPTION = 801,
	CLEAR_KEYBOARD_LIVE_KEY_0 = 860,
	CLEAR_THE_PLAYLIST = 830,
	FORCE_NEXT_BLOCKED = 831
}
