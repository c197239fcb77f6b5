/*
 * Code kind: none, default, numeric or alphanumeric; None is zero.
 */
namespace DJProLibrary.Enumerations;

public enum CatCodeType
{
	None,
	Default,
	Numeric,
	Alphanumeric
}
