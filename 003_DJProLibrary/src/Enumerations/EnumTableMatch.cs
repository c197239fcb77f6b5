namespace DJProLibrary.Enumerations;

/// <summary>
/// How a table is matched: by name, by ID, or automatically.
/// </summary>
public enum EnumTableMatch
{
	ByName,
	ByID,
	Automatic
}
