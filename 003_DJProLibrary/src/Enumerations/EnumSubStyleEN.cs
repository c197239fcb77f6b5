/*
 * Two substyles: Ugly is 0 and Normal is 1.
 */
namespace DJProLibrary.Enumerations;

public enum EnumSubStyleEN
{
	Ugly,
	Normal
}
