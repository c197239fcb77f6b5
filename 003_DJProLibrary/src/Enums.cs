/*
 * Declares two enums listing user kinds and folder structure layouts.
 */
namespace DJProLibrary
{
    public enum UserType
    {
        /// <summary>
        /// None is zero, so unset UserType values read as None.
        /// </summary>
        None,
        Admin,
        User,
        Guest
    }

    public enum FoldersType
    {
        OldDJProStructure,
        NewDJProStructure, 
        STStructure
    }
}
