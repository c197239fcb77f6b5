namespace DJProLibrary.Enumerations;

/// <summary>
/// Folder layout kinds: old structure, new structure, or ST structure.
/// </summary>
public enum FoldersType
{
	OldDJProStructure,
	NewDJProStructure,
	STStructure
}
