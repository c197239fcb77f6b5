/*
 * Two-way direction flag, where OUT is 0 and IN is 1.
 */
namespace DJProLibrary.Enumerations;

public enum Direction
{
	OUT,
	IN
}
