/*
 * Marks a genre as breakable (0) or not breakable (1).
 */
namespace DJProLibrary.Enumerations;

public enum EnumGenreAttribute
{
	Breakable,
	NotBreakable
}
