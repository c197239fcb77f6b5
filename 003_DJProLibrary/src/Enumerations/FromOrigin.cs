namespace DJProLibrary.Enumerations;

/// <summary>
/// Origin choices: by genre ID, path, file, genre, or code.
/// </summary>
public enum FromOrigin
{
	ByGenreID,
	ByPath,
	ByFile,
	ByGenre,
	ByCode
}
