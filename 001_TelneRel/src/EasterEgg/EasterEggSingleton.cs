using System.Windows.Forms;

namespace TelneRel.EasterEgg
{
    /// <summary>
    /// The one registry of eggs, made on first use, and the egg it has chosen: the About box
    /// hands it the keys typed in it and hosts the egg whose code they make.
    /// </summary>
    public class EasterEggSingleton
    {
        private static EasterEggSingleton _instance;
        private EasterEgg _eggs;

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

        public IEasterEgg CurrentEgg { get { return _eggs == null ? null : _eggs.CurrentEgg; } }

        internal void KeyDown(KeyEventArgs e)
        {
            if (_eggs == null) _eggs = new EasterEgg();
            _eggs.KeyDown(e);
        }
    }
}
