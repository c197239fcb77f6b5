using DJProLibrary.Constants;
using DJProLibrary.Databases.Structures;
using System;
using System.Collections.Generic;
using System.Data;

namespace DJProLibrary.Databases.Abstracts
{
    /// <summary>
    /// Classe astratta da cui derivano tutti i manager del database
    /// </summary>
    public abstract class DbManager
    {
        /// <summary>
        /// Dispose only clears this reference and releases nothing else.
        /// </summary>
        public DbManagerDJPro Odbm;

        #region [ Abstract ]
        /// <summary>
        /// Each subclass maps one database table to its codes, fields and record objects.
        /// </summary>
        public abstract string AssignNewCode(string sDBTable);
        
        public enum UpdateFileNameOperation
        {
            None,
            MoveTheFile,
            CopyTheFile
        }

        public abstract string AssignNewCode(string sDBTable, Dictionary<string, string> dictionary);

        public abstract void FillDataUID(ref Dictionary<string, string> dictionary);

        /// <summary>
        /// Recupera le informazioni della riga e le salva nell'oggetto relativo
        /// </summary>
        /// <param name="obj"></param>
        public abstract bool SetMultipleValue(object obj);

        /// <summary>
        /// Aggiorna il Filename su database in caso di cambiamento della directory di destinazione
        /// </summary>
        /// <param name="operation"></param>
        public abstract void UpdateFileName(UpdateFileNameOperation operation);
        
        public abstract string GetCode();

        public abstract string GetDescription();

        public abstract string GetFullFileName();

        public abstract object GetAllData();

        public abstract object GetAllDataFromDataRow(DataRow row);

        public abstract string GetGenreFromDataRow(DataRow row);

        public abstract string GetSQLAndCode(Dictionary<string, string> dictionary);

        public abstract Djjprg DataRowToDjjprg(DataRow row);

        /// <summary>
        /// Nome del capo che contiene il codice
        /// </summary>
        /// <returns></returns>
        public abstract string GetCodeField();

        public abstract string GetGenreField();

        public abstract string GetArtistField();

        public abstract string GetFilenameField();

        public abstract string GetDescriptionField();
        #endregion

        /// <summary>
        /// Rimuove dalla memoria l'oggetto ODBM
        /// </summary>
        public void Dispose()
        {
            Odbm = null;
        }

        /// <summary>
        /// Returns an empty string when the column is missing or the read fails, so callers cannot
        /// tell that apart from an empty value.
        /// </summary>
        internal string GetRowValue(DataRow row, string columnName)
        {
            string retVal = "";
            try
            {
                retVal = row[columnName].ToString();
            }
            catch (Exception)
            {

                retVal = "";
            }

            return retVal;
        }
    }
}
