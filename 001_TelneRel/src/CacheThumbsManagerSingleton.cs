/*
 * Lazily creates one shared CacheThumbsManager on first read of Instance, and reports whether that
 * has happened yet.
 */
namespace TelneRel
{
    public static class CacheThumbsManagerSingleton
    {
        static CacheThumbsManager _Instance;
        public static CacheThumbsManager Instance {
            get {
                if (_Instance == null) {
                    _Instance = new CacheThumbsManager();
                }
                return _Instance;
            }
        }

        /// <summary>
        /// Reading this never creates the manager, unlike Instance.
        /// </summary>
        public static bool IsInitialize {
            get {
                return _Instance != null;
            }
        }

    }
}
