using System.ComponentModel;

namespace DJProLibrary.Enumerations;

/// <summary>
/// Substyles, each carrying Description text; Default is -1 and Classic is 0.
/// </summary>
public enum EnumSubStyleXJ
{
	[Description("Default")]
	Default = -1,
	[Description("Classic")]
	Classic,
	[Description("XJ")]
	XJ,
	[Description("XJWIP")]
	XJWIP
}
