/*
 * Stores the cells of a grid as a flat list and derives record and field counts that UserTable
 * uses to size a DataTable. fillMatrix appends cells and sets the counts; getValue looks up a cell
 * by position.
 */
using System;
using System.Collections.Generic;

namespace TelneRel.Data.DataSource
{
    class Matrix
    {
        private List<Cell> _cContents;

        private int _iRecords;

        private int _iFields;

        public List<Cell> cContents
        {
            get
            {
                return _cContents;
            }
        }

        public int iRecords
        {
            get
            {
                return _iRecords;
            }
        }
        public int iFields
        {
            get
            {
                return _iFields;
            }
        }

        public Matrix()
        {
            _cContents = new List<Cell>();
        }

        /// <summary>
        /// Expects cells ordered by row. The record count starts at 1 and grows each time a cell's
        /// X equals it, and the fields of row 0 are counted the same way. Example: rows of 3, 2 and
        /// 3 fields give 3 records and 3 fields, while cells only in rows 0 and 2 stay at 1 record.
        /// Returns the last cell's index, or 0 when empty.
        /// </summary>
        public int fillMatrix(List<Cell> lcContents)
        {
            int iRec = 1;
            int iFie = 1;
            int iComp = 0;
            for (int i = 0; i < lcContents.Count; i++)
            {
                if (lcContents[i].iX == iRec)
                    iRec++;
                if (lcContents[i].iY == iFie && lcContents[i].iX == 0)
                    iFie++;
                _cContents.Add(lcContents[i]);
                iComp = i;
            }
            _iRecords = iRec;
            _iFields = iFie;
            Console.WriteLine("rec " + _iRecords.ToString() + " fiel " + _iFields.ToString());
            return iComp;
        }

        /// <summary>
        /// Searches the cells in order and returns the first matching cell's value, or null when no
        /// cell has that position.
        /// </summary>
        public object getValue(int iX, int iY)
        {
            object oResult = null;
            for (int i = 0; i < _cContents.Count; i++)
            {
                if (_cContents[i].iX == iX && _cContents[i].iY == iY)
                {
                    oResult = _cContents[i].oValues;
                    break;
                }
            }
            return oResult;
        }
    }
}
