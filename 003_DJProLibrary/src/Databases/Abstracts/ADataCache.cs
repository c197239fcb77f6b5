using System;
using DJProLibrary.Databases.Structures;
using DJProLibrary.Databases.Interfaces;

namespace DJProLibrary.Databases.Abstracts
{
    /// <summary>
    /// Cached data expires 180 seconds after LastRead; a default LastRead counts as already
    /// expired.
    /// </summary>
    internal class ADataCache : IDataCache
    {
        public string SQLString { get; set; }
        public DateTime LastRead { get; set; }
        private int mExpireSeconds = 180;

        /// <summary>
        /// Metodo che verifica se i dati sono scaduti
        /// </summary>
        /// <returns></returns>
        public virtual bool IsExpired()
        {
            //Calcolo la differenza tra l'ultima lettura e l'orario attuale
            //se è superiore i dati sono da considerare scaduti
            if((DateTime.Now - LastRead).TotalMilliseconds > mExpireSeconds * 1000)
                return true;
            else
                return false;
        }
    }
}
