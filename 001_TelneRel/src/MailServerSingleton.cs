/*
 * Lazily creates one shared MailServer in asynchronous mode on first access to Instance;
 * IsInitialize reports whether that happened without creating it.
 */
namespace TelneRel
{
    public static class MailServerSingleton
    {
        private static MailServer _Instance = null;

        public static MailServer Instance
        {
            get
            {
                if (_Instance == null)
                {
                    _Instance = new MailServer(true);
                }
                return _Instance;
            }
        }

        public static bool IsInitialize
        {
            get { return (_Instance != null); }
        }
    }
}
