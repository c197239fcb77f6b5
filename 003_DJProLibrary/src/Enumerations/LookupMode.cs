namespace DJProLibrary.Enumerations;

/// <summary>
/// Lookup order: sequential (0) or random (1).
/// </summary>
public enum LookupMode
{
	Sequential,
	Random
}
