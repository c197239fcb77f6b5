namespace TelneRel
{
    /// <summary>
    /// Translates the texts of the screens. No language file is shipped, so a text comes back as
    /// it is given, and a pushed operation runs at once with its text.
    /// </summary>
    public class Translator
    {
        public delegate void TranslateOperation<T>(T value);

        private static readonly Translator _instance = new Translator();

        public static Translator Instance { get { return _instance; } }

        private Translator() { }

        public string T(string text)
        {
            return text;
        }

        /// <summary>Runs the operation with the value, as a change of language would run it again.</summary>
        public void Push<T>(TranslateOperation<T> operation, T value)
        {
            if (operation != null) operation(value);
        }
    }
}
