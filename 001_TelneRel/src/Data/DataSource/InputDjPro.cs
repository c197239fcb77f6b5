/*
 * Reads a song description file line by line and turns it into a DataSet with one row and seven
 * columns. The constructor loads the file's lines through the base class. loadDataSource picks out
 * the quoted value of each line that names a known field and stores it on a single Song. getMatrix
 * then lays that song out as row 0 of a Matrix, which UserTable copies into a DataTable added to
 * dsTables.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TelneRel.Data.DataSource.Interfaces_Abstract;

namespace TelneRel.Data.DataSource
{
    class InputDjPro : InputXmlGeneric, IInputDataSource
    {
        private Song _sCurrentSong;

        protected DataTable _dt;

        public Song sCurrentSong
        {
            get { return _sCurrentSong; }
            set { _sCurrentSong = value; }
        }

        private Matrix mMatrix;
        private UserTable utConverter;

        public InputDjPro(string sFile)
        {
            sFileName = sFile;
            mMatrix = new Matrix();
            _sCurrentSong = new Song();
            // The list must exist before readFile, because readFile adds lines to it rather than
            // creating it.
            _lsRows = new List<string>();
            _ds = new DataSet();
            readFile();
        }

        /// <summary>
        /// Lays out the song's fields at row iPos in a fixed column order: title, author, album,
        /// kind, composer, year and code as columns 0 to 6.
        /// </summary>
        private List<Cell> createCells(int iPos, Song sCur)
        {
            List<Cell> lcCells = new List<Cell>();
            lcCells.Add(new Cell(iPos, 0, sCur.sTitle));
            lcCells.Add(new Cell(iPos, 1, sCur.sAuthor));
            lcCells.Add(new Cell(iPos, 2, sCur.sAlbum));
            lcCells.Add(new Cell(iPos, 3, sCur.sKind));
            lcCells.Add(new Cell(iPos, 4, sCur.sComposer));
            lcCells.Add(new Cell(iPos, 5, sCur.sYear));
            lcCells.Add(new Cell(iPos, 6, sCur.sCode));
            return lcCells;
        }

        /// <summary>
        /// Each field is matched by a substring anywhere in the line, and the first matching
        /// keyword in this chain wins. A later line with the same keyword overwrites the earlier
        /// value, so only the last value of each field is kept. Fields with no matching line stay
        /// null.
        /// </summary>
        public override bool loadDataSource()
        {
            for (int i = 0; i < lsFileRows.Count; i++)
            {
                if (lsFileRows[i].IndexOf("\"") < 0)
                    continue;

                if (lsFileRows[i].IndexOf("brano") > -1)
                {
                    // Example: the line <brano nome="X"> splits on the double quote into <brano
                    // nome=, X and >, so X, the value between the first two quotes, is taken.
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    // A line with no double quote is skipped above, so sSplit[1] exists here.
                    sCurrentSong.sTitle = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("artista") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sAuthor = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("album") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sAlbum = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("anno") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sYear = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("genere") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sKind = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("compositore") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sComposer = sSplit[1];
                }
                else if (lsFileRows[i].IndexOf("codea") > -1)
                {
                    string[] sSplit = lsFileRows[i].Split(new string[] { "\"" }, StringSplitOptions.None);
                    sCurrentSong.sCode = sSplit[1];
                }

            }
            // The one song gives cells (0,0) to (0,6). Matrix counts 1 record, since no cell has X
            // equal to 1, and 7 fields, so the table has one row of seven columns.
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
            }
            catch (DataException)
            {
                return false;
            }
        }

        private Matrix getMatrix()
        {
            mMatrix.fillMatrix(createCells(0, _sCurrentSong));
            return mMatrix;
        }

        private object findValue(int iX, int iY)
        {
            return mMatrix.getValue(iX, iY);
        }
    }
}
