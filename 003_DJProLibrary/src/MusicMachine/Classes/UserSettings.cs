using TelneRel.INI;

namespace DJProLibrary.MusicMachine.Classes
{
    /// <summary>
    /// A user of the radio: name and password, group, directory (LDAP) account, the user's own
    /// settings file (NAME.RUN) and the rights read from it.
    /// </summary>
    public class UserSettings
    {
        public string Name { get; set; }
        public string Margi { get; set; }
        public string GroupName { get; set; }
        public string LDAP { get; set; }
        public INIFIle UserFile { get; set; }
        public bool Allowed { get; set; }
        public bool ShowMasked { get; set; }
        /// <summary>One character per category, gate and fixed slot: '1' allows seeing it.</summary>
        public string ViewFlags { get; set; }
        /// <summary>One character per category, gate and fixed slot: '1' allows inserting into it.</summary>
        public string InsFlags { get; set; }
    }
}
