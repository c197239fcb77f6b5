using System;

namespace TelneRel.Profile
{
    /// <summary>
    /// Delegate that represents a method to handle the Changing event of a profile.
    /// </summary>
    public delegate void ProfileChangingHandler(object sender, ProfileChangingArgs e);

    /// <summary>
    /// Delegate that represents a method to handle the Changed event of a profile.
    /// </summary>
    public delegate void ProfileChangedHandler(object sender, ProfileChangedArgs e);
}
