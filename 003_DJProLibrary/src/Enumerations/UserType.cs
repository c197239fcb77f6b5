namespace DJProLibrary.Enumerations;

/// <summary>
/// Same numbering as EnumUserType, with None in place of Unknown.
/// </summary>
public enum UserType
{
	None,
	Admin,
	User,
	Guest
}
