using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.IO;
using System.Windows.Forms;

namespace TelneRel.Data.DataSource
{
    #region InputHTMLTable
    /// <summary>
    /// Fornisce la sorgente dati da un documento HTML. Restiutisce la prima tabella
    /// </summary>
    /// <remarks>
    /// Il programma effettua i seguenti passaggi:
    /// <para>1. Fornisce al riferimento locale di matrice, un oggetto di tipo: matrice.<see cref="TelneRel.Data.DataSource.Matrix"/></para>
    /// <para>2. Carica l'HTML e crea le collezioni selezionando il contenuto degli oggetti delle celle (<seealso cref="TelneRel.Data.DataSource.Cell"/>)</para>
    /// <para>3. Utilizza il metodo di riempimento della matrice <see cref="fillMatrix()"/></para>
    /// <para>4. Effettua la conversione e popola la propria collezione di tabelle (<seealso cref="IInputDataSource"/>), 
    /// alla posizione priva di (0) si trova la prima tabella a nostra disposizione.</para>
    /// <para>L'utente dovrà richiedere una delle procedure di inizializzazione richiamando uno dei 
    /// metodi di conversione: <see cref="TelneRel.Data.DataSource.IInputDataSource.loadDataSource()"/></para>
    /// </remarks>
    public class InputHTMLTable : TelneRel.Data.DataSource.Interfaces_Abstract.IInputDataSource
    {
        /// <summary>
        /// Indica il convertitore formato HTML
        /// </summary>
        private UserTable utConverter;
        /// <summary>
        /// Indica la matrice delle celle di convservazione
        /// </summary>
        private Matrix mMatrix;
        /// <summary>
        /// Specifica il nome del file da caricare
        /// </summary>
        private string FileName { get; set; }
        protected DataTable _dt;
        private List<Cell> _lcCells;
        public List<Cell> lcCells
        {
            get
            {
                return _lcCells;
            }
        }
        protected DataSet _ds;
        public DataSet dsTables
        {
            get
            {
                return _ds;
            }
        }

        private List<string> _lsRows;
        public List<string> lsFileRows
        {
            get
            {
                return _lsRows;
            }
        }
        /// <summary>
        /// Inizializza la classe, carica il file HTML e predispone il contenuto dei dati della sorgente dati.
        /// Richiede file analizzato, contenente una tabella.
        /// </summary>
        /// <param name="sFile">Path assoluto del file di origine</param>
        public InputHTMLTable(string sFile)
        {
            FileName = sFile;
            mMatrix = new Matrix();
            _lsRows = new List<string>();

            _ds = new DataSet();

            readFile();
        }

        private string _body = string.Empty;
        private string _table = string.Empty;
        /// <summary>
        /// Crea la cella compoenendola con le proprietà di X,Y e contenuto
        /// </summary>
        /// <param name="iX">Specifica la riga</param>
        /// <param name="iY">Specifica la colonna</param>
        /// <param name="sField">Specifica il valore Field</param>
        private void createCells(int iX, int iY, string sField)
        {            
            if (string.IsNullOrEmpty(sField))
                return;
            
            int i = sField.IndexOf(">");
            int l = sField.IndexOf("</td");
            if (l < 0) l = sField.LastIndexOf("<");
            
            if (l <= i)
                return;
            
            string s = sField.Substring(i + 1, l - i - 1);
            _lcCells.Add(new Cell(iX, iY, s));
        }
        /// <summary>
        /// Restituisce la matrice delle celle riempita
        /// </summary>
        private Matrix getMatrix()
        {
            if (mMatrix == null)
                return mMatrix;
            
            mMatrix.fillMatrix(_lcCells);
            return mMatrix;
        }
        /// <summary>
        /// Ricerca il riferimento valore della cella di nostro interesse
        /// </summary>
        /// <param name="iX">Specifica la riga</param>
        /// <param name="iY">Specifica la colonna</param>
        private object findValue(int iX, int iY)
        {
            if (mMatrix == null)
                return null;
            
            return mMatrix.getValue(iX, iY);
        }
        /// <summary>
        /// Legge il file di sorgente dati, Passo preliminare al caricamento della fonte dati.
        /// </summary>
        private void readFile()
        {
            _lsRows = new List<string>();
            _body = string.Empty;
            _table = string.Empty;
            
            if (string.IsNullOrEmpty(FileName))
            {
                _lsRows = null;
            }
            else
            {
                try
                {
                    if (!System.IO.File.Exists(FileName))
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
                string fileContent = System.IO.File.ReadAllText(FileName);
                if (string.IsNullOrEmpty(fileContent))
                    return;
                
                _body = GetHTMLPart(fileContent, "body");
                if (string.IsNullOrEmpty(_body))
                    return;
                
                _table = GetHTMLPart(_body, "table");
                if (string.IsNullOrEmpty(_table))
                    return;

                string[] sTempListRows = new string[1];
                sTempListRows[0] = "<tr";
                string[] sTemp = _table.Split(sTempListRows , StringSplitOptions.RemoveEmptyEntries);
                _lsRows.AddRange(sTemp);
                sTemp = null;
            }
        }

        private string GetHTMLPart(string sToCheck, string sToSearch)
        {
            string Return = string.Empty;
            if (string.IsNullOrEmpty(sToCheck))
                return Return;

            int iOF = sToCheck.IndexOf("<" + sToSearch);
            if (iOF < 0)
                return Return;
            
            int lOF = sToCheck.IndexOf("</" + sToSearch + ">");
            if (lOF < 0)
                lOF = sToCheck.IndexOf("</ " + sToSearch + ">");

            if (lOF < iOF)
                return Return;

            Return = sToCheck.Substring(iOF, lOF - iOF);
            return Return;
        }

        /// <summary>
        /// Carica la fonte dati popolando la propria collezione di tabelle (<see cref="IInputDataSource.dtTable"/>)
        /// </summary>
        /// <returns>True to success</returns>
        public bool loadDataSource()
        {
            _lcCells = new List<Cell>();
            _ds = new DataSet();

            if (_lsRows == null)
                return false;
            
            string[] sTmpCell = new string[1];
            sTmpCell[0] = "<td";
            // Rows and cells are numbered from 0, as Matrix counts them.
            int iRow = 0;
            for (int iLst = 0; iLst < _lsRows.Count; iLst++)
            {
                if (!_lsRows[iLst].Contains(sTmpCell[0]))
                    continue;
                
                string[] sTemp = _lsRows[iLst].Split(sTmpCell, StringSplitOptions.RemoveEmptyEntries);
                int iColumn = 0;
                for (int iCell = 0; iCell < sTemp.Length; iCell++)
                {
                    if (!sTemp[iCell].Contains(sTmpCell[0].Remove(0, 1) + ">"))
                        continue;
                    
                    createCells(iRow, iColumn++, sTemp[iCell]);
                }
                iRow++;
            }
            //Da qui iniziamo la procedura di conversione.
            mMatrix = new Matrix();
            utConverter = new UserTable(getMatrix());
            utConverter.fillUserTable();

            try
            {
                _dt = utConverter.dt;
                _ds.Tables.Add(_dt);
                if (_ds.Tables.Count == 0)
                    return false;
                return true;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// La classe Cell, crea la cella di per se, compilando i 3 campi necessari all'organizzazione
    /// della memoria di salvataggio stabbile.
    /// </summary>
    public class Cell
    {
        /// <summary>
        /// Indica la X della cella corrente
        /// </summary>
        private int _iX;
        /// <summary>
        /// Indica la Y della cella corrente
        /// </summary>
        private int _iY;
        /// <summary>
        /// Indica il valore della cella correnta
        /// </summary>
        private object _oValues;

        public int iX
        {
            get
            {
                return _iX;
            }
            set
            {
                _iX = value;
            }
        }
        public int iY
        {
            get
            {
                return _iY;
            }
            set
            {
                _iY = value;
            }
        }
        public object oValues
        {
            get
            {
                return _oValues;
            }
        }
        
        /// <summary>
        /// Inizializza e crea l'oggetto compilandolo con i parametri passati.
        /// </summary>
        /// <param name="iX">Indica la X della cella corrente</param>
        /// <param name="iY">Indica la Y della cella corrente</param>
        /// <param name="oVal">Indica il valore della cella correnta</param>
        public Cell(int iX, int iY, object oVal)
        {
            _iX = iX;
            _iY = iY;
            _oValues = oVal;
        }
    }
    #endregion
}
