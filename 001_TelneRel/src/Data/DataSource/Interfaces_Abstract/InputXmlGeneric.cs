/*
 * Holds the file-backed state shared by the XML-style sources: the file name, its lines and the
 * DataSet that subclasses fill in loadDataSource. Subclass constructors set sFileName and create
 * _lsRows before calling readFile.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace TelneRel.Data.DataSource.Interfaces_Abstract
{
    abstract public class InputXmlGeneric
    {
        protected InputXmlGeneric()
        {
        }

        protected DataSet _ds;
        protected List<string> _lsRows;
        protected string sFileName;

        public abstract bool loadDataSource();

        public DataSet dsTables
        {
            get { return _ds; }
        }

        public List<string> lsFileRows
        {
            get { return _lsRows; }
        }

        /// <summary>
        /// Appends the file's lines to _lsRows, so the list must already exist. With an empty name
        /// or a missing file the list is set to null and the read that follows throws. That
        /// exception is swallowed, so _lsRows ends null.
        /// </summary>
        protected void readFile()
        {
            string sFile = string.Empty;
            string sRow = string.Empty;
            string[] saFile = null;

            if (string.IsNullOrEmpty(sFileName))
            {
                _lsRows = null;
            }

            if (!System.IO.File.Exists(sFileName))
            {
                _lsRows = null;
            }

            try
            {
                saFile = System.IO.File.ReadAllLines(sFileName);
                for (int i = 0; i < saFile.Length; i++)
                {
                    _lsRows.Add(saFile[i]);
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Returns the loaded lines, each ended by "\n", or an empty string when no lines are
        /// loaded.
        /// </summary>
        public string print()
        {
            string sPrint = string.Empty;
            if (_lsRows == null)
            {
                return sPrint;
            }
            for (int i = 0; i < _lsRows.Count; i++)
            {
                sPrint += _lsRows[i] + "\n";
            }
            return sPrint;
        }

    }
}
