/*
 * Pairs a text key with MAXLANG (twelve) value slots, each null until filled.
 */
namespace DJProLibrary
{
    public class MessageStruc
    {
        const int MAXLANG = 12;

        public string Key { get; set; }
        public string[] Values { get; set; }

        public MessageStruc()
        {
            Key = "";
            Values = new string[MAXLANG];
        }
    }
}
