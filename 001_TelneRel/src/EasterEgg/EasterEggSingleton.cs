namespace TelneRel.EasterEgg
{
    /// <summary>
    /// The egg the About box hosts. No egg is chosen yet, so the About box opens without one.
    /// </summary>
    public class EasterEggSingleton
    {
        private static EasterEggSingleton _instance;

        public static EasterEggSingleton Instance
        {
            get
            {
                if (_instance == null) _instance = new EasterEggSingleton();
                return _instance;
            }
        }

        /// <summary>Whether Instance has been made yet, without making it.</summary>
        public static bool IsInitialize { get { return _instance != null; } }

        public IEasterEgg CurrentEgg { get; private set; }
    }
}
