/*
 * Grid color slots: row and header styles take 1 to 5, and hour-range colors restart at 20 and run
 * to 27.
 */
namespace DJProLibrary.Enumerations;

public enum EnumGridColor
{
	None,
	OddRowStyleBackColor,
	EvenRowStyleBackColor,
	OddRowStyleForeColor,
	EvenRowStyleForeColor,
	HeadForeColor,
	HoursMin6BackColor = 20,
	HoursMin6ForeColor,
	Hours6To24BackColor,
	Hours6To24ForeColor,
	Hours24To36BackColor,
	Hours24To36ForeColor,
	Hours36To72BackColor,
	Hours36To72ForeColor
}
