/*
 * Turns a delimited text file into a DataSet with one table. The constructor reads all the file's
 * lines at once. loadDataSource splits each line on sSeparators into Cell objects keyed by line
 * and field position. A Matrix then works out the row and column counts from those cells, and a
 * UserTable copies the matrix into a DataTable. Each load replaces the cells and the DataSet, so
 * dsTables only shows the latest result.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TelneRel.Data.DataSource.Interfaces_Abstract;

namespace TelneRel.Data.DataSource
{
    public class InputCsv : IInputDataSource
    {
        private Matrix mMatrix;
        /// <summary>
        /// Holds one Cell per split field, with the line index as X and the field index as Y;
        /// rebuilt on every loadDataSource.
        /// </summary>
        private List<Cell> _lcCells;
        private List<string> _lsRows;
        private string sFileName;

        private string[] _sSeparators;

        public List<Cell> lcCells
        {
            get { return _lcCells; }
        }

        public List<string> lsFileRows
        {
            get { return _lsRows; }
        }

        public string[] sSeparators
        {
            get
            {
                return _sSeparators;
            }

            set
            {
                _sSeparators = value;
            }
        }

        protected DataSet _ds;
        protected DataTable _dt;

        private UserTable utConverter;

        public DataSet dsTables
        {
            get { return _ds; }
        }

        public InputCsv(string sFile)
        {
            mMatrix = new Matrix();
            sFileName = sFile;
            _lsRows = new List<string>();
            _ds = new DataSet();
            readFile();
        }

        private void createCells(int iX, int iY, string sField)
        {
            _lcCells.Add(new Cell(iX, iY, sField));
        }

        /// <summary>
        /// Fills _lsRows with every line of the file. The list is left null when the name is empty,
        /// the file does not exist or the existence check throws, and loadDataSource then returns
        /// false.
        /// </summary>
        private void readFile()
        {
            _lsRows = new List<string>();
            if (string.IsNullOrEmpty(sFileName))
            {
                _lsRows = null;
            }
            else
            {
                try
                {
                    if (!System.IO.File.Exists(sFileName))
                    {
                        _lsRows = null;
                        return;
                    }
                }
                catch
                {
                    _lsRows = null;
                    return;
                }

                string[] saRows = System.IO.File.ReadAllLines(sFileName);
                _lsRows.AddRange(saRows);
            }
        }

        private Matrix getMatrix()
        {
            mMatrix.fillMatrix(_lcCells);
            return mMatrix;
        }

        private object findValue(int iX, int iY)
        {
            return mMatrix.getValue(iX, iY);
        }

        public bool loadDataSource()
        {
            return loadDataSource(true);
        }

        public bool loadDataSource(bool bRemoveEmptyEntries)
        {
            _lcCells = new List<Cell>();
            _ds = new DataSet();

            

            if (_lsRows == null)
                return false;
            for (int i = 0; i < _lsRows.Count; i++)
            {
                StringSplitOptions sTemp = StringSplitOptions.None;
                if (bRemoveEmptyEntries)
                    sTemp = StringSplitOptions.RemoveEmptyEntries;

                // Example with separator ";": the line "a;;b" gives a and b as fields 0 and 1 when
                // empty entries are removed, but a, an empty field and b as fields 0 to 2
                // otherwise. A null separator array makes String.Split split on white space.
                string[] sRow = _lsRows[i].Split(_sSeparators, sTemp);
                for(int j = 0; j < sRow.Length; j++)
                {
                    createCells(i, j, sRow[j]);
                }
            }

            // A new Matrix is needed because fillMatrix appends to the cells it already holds, so
            // a reused one would still carry the previous load's cells.
            mMatrix = new Matrix();

            utConverter = new UserTable(getMatrix());
            utConverter.fillUserTable();

            try
            {
                _dt = utConverter.dt;
                _ds.Tables.Add(_dt);
                if (_ds.Tables.Count == 0)
                    return false;
                else
                    return true;
            }catch
            {
                return false;
            }
        }

        /// <summary>
        /// Reads the file again before joining, so the result shows the file as it is now, with
        /// each line ended by "\n"; this also replaces the lines loadDataSource works from.
        /// </summary>
        public string print()
        {
            string sPrint = string.Empty;
            readFile();
            for (int i = 0; i < _lsRows.Count; i++)
            {
                sPrint += _lsRows[i] + "\n";
            }
            return sPrint;
        }
    }
}
