namespace DJProLibrary.Enumerations;

/// <summary>
/// User roles, with Unknown at 0 followed by Admin, User and Guest.
/// </summary>
public enum EnumUserType
{
	Unknown,
	Admin,
	User,
	Guest
}
