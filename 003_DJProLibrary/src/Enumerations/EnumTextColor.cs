namespace DJProLibrary.Enumerations;

/// <summary>
/// Text color states numbered from 1, so no member has the value 0.
/// </summary>
public enum EnumTextColor
{
	TextOK = 1,
	TextError,
	TextOKMandatory
}
