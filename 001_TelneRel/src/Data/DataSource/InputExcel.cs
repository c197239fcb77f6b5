/*
 * Loads worksheets of an Excel workbook into a DataSet through the ACE OLE DB provider.
 * loadDataSource reads every table the provider lists into a table of its own. The overload that
 * takes a tab, a row range and a column list replaces the DataSet's contents with a single table
 * holding just that slice. getColumnNames reads the header row of one sheet. Fill failures inside
 * the imports go to OnOleException as messages, and both loadDataSource methods turn any other
 * exception into false.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using TelneRel.Data.DataSource.Interfaces_Abstract;

namespace TelneRel.Data.DataSource
{
    public class InputExcel : IInputDataSource
    {
        private DataSet _ds;
        public DataSet dsTables
        {
            get { return _ds; }
        }
        private List<string> _lsData = new List<string>();

        private string sFileName;

        public InputExcel(string sFile)
        {
            sFileName = sFile;
            _ds = new DataSet();
        }
        #region Events
        public delegate void OnOleExceptionEventHandler(string sMessage);

        /// <summary>
        /// Raised with the exception's message when filling a sheet fails; the two imports react
        /// differently when no handler is attached.
        /// </summary>
        public event OnOleExceptionEventHandler OnOleException;
        #endregion
        private void ImportExcelXLS(string FileName, bool hasHeaders)
        {
            // With HDR=Yes the provider takes the sheet's first row as column names instead of
            // data.
            string HDR = hasHeaders ? "Yes" : "No";
            string strConn;

            strConn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + FileName + ";Extended Properties=\"Excel 8.0;HDR=" + HDR + ";IMEX=2\"";

            using (OleDbConnection OleConn = new OleDbConnection(strConn))
            {
                OleConn.Open();
                DataTable dtExcelSchema;
                // Lists the workbook's tables through the provider's schema, filtered to
                // TABLE_TYPE TABLE; each TABLE_NAME found is queried in full and stored as a table
                // of the same name.
                dtExcelSchema = OleConn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
                foreach (DataRow drExcelSchema in dtExcelSchema.Rows)
                {
                    string SheetName = drExcelSchema["TABLE_NAME"].ToString();
                    string SQL = "SELECT * FROM [" + SheetName + "]";

                    OleDbCommand Cmd = new OleDbCommand(SQL, OleConn);
                    Cmd.CommandType = CommandType.Text;
                    DataTable dt = new DataTable(SheetName);
                    try
                    {
                        OleDbDataAdapter da = new OleDbDataAdapter(Cmd);
                        da.Fill(dt);
                    }
                    catch (Exception ex)
                    {
                        // With no handler the method returns at once, so this sheet and all later
                        // ones are left out. With a handler the message is reported, the table is
                        // still added, empty or partly filled, and the loop goes on.
                        if (OnOleException == null)
                            return;
                        OnOleException(ex.Message);
                    }

                    _ds.Tables.Add(dt);
                }
            }
        }

        private void ImportExcelXLSLimit(string FileName, string sFileTab, bool hasHeaders, int iStart, int iEnd, string[] saColumn)
        {
            string HDR = hasHeaders ? "Yes" : "No";
            // A null column list ends the import with the DataSet untouched, so the caller's table
            // count then reflects any earlier load.
            if (saColumn == null)
                return;
            string strColumns = string.Empty;
            // Builds a bracketed, comma-separated column list; for example {"Name","Age"} gives
            // [Name],[Age].
            for (int i = 0; i < saColumn.Length; i++)
            {
                if (string.IsNullOrEmpty(strColumns))
                    strColumns += "[" + saColumn[i] + "]";
                else
                    strColumns += ",[" + saColumn[i] + "]";
            }

            string strConn;

            strConn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + FileName + ";Extended Properties=\"Excel 8.0;HDR=" + HDR + ";IMEX=2\"";

            using (OleDbConnection OleConn = new OleDbConnection(strConn))
            {
                OleConn.Open();
                DataTable dtExcelSchema;
                dtExcelSchema = OleConn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
                // Clears earlier tables so the DataSet holds only this slice.
                _ds.Tables.Clear();
                string SheetName = sFileTab;
                // Only the first iEnd rows are fetched, and rows before iStart are dropped below.
                // Example: iStart 2 and iEnd 5 keep the third to fifth data rows, three in all.
                string SQL = "SELECT TOP " + iEnd.ToString() + " " + strColumns + " FROM [" + SheetName + "]";

                OleDbCommand Cmd = new OleDbCommand(SQL, OleConn);
                Cmd.CommandType = CommandType.Text;
                DataTable dt = new DataTable(SheetName);
                try
                {
                    OleDbDataAdapter da = new OleDbDataAdapter(Cmd);
                    da.Fill(dt);

                    // Filled rows have already been accepted, so Delete only marks them and they
                    // stay in place until AcceptChanges. Indexes 0 to iStart-1 therefore keep
                    // pointing at the first rows. An iStart past the row count throws, which is
                    // reported and leaves the table out.
                    for (int i = 0; i < iStart; i++)
                        dt.Rows[i].Delete();
                    dt.AcceptChanges();

                    _ds.Tables.Add(dt);
                }
                catch (Exception ex)
                {
                    if (OnOleException != null)
                        OnOleException(ex.Message);
                }
            }
        }

        /// <summary>
        /// Returns the header names of columns iStartCol up to but not including iEndCol; for
        /// example (tab, 1, 4) gives the names of columns 1, 2 and 3. Returns null for an empty tab
        /// name or when iStartCol is above iEndCol. HDR=YES makes the names come from the first
        /// row, and a range past the last column throws to the caller.
        /// </summary>
        public string[] getColumnNames(string sTabName, int iStartCol, int iEndCol)
        {
            string strConn;

            strConn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + sFileName + ";Extended Properties=\"Excel 8.0;HDR=YES;IMEX=2\"";

            string[] sSheet = null;
            if (string.IsNullOrEmpty(sTabName))
                return sSheet;
            if (iStartCol > iEndCol)
                return sSheet;

            using (OleDbConnection OleConn = new OleDbConnection(strConn))
            {
                OleConn.Open();

                string SheetName = sTabName;
                string SQL = "SELECT TOP 1 * FROM [" + SheetName + "]";

                OleDbCommand Cmd = new OleDbCommand(SQL, OleConn);
                Cmd.CommandType = CommandType.Text;
                DataTable dt = new DataTable(sTabName);
                OleDbDataAdapter da = new OleDbDataAdapter(Cmd);
                da.Fill(dt);

                sSheet = new string[iEndCol - iStartCol];
                for (int i = 0; i < iEndCol - iStartCol; i++)
                {
                    sSheet[i] = dt.Columns[i + iStartCol].ColumnName;
                }
            }
            return sSheet;
        }

        /// <summary>
        /// Returns the names of the first iCol columns.
        /// </summary>
        public string[] getColumnNames(string sTabName, int iCol)
        {
            return getColumnNames(sTabName, 0, iCol);
        }

        public bool loadDataSource()
        {
            try
            {
                ImportExcelXLS(sFileName, true);
                if (_ds.Tables.Count == 0)
                    return false;
                else
                    return true;
            }
            catch
            {
                return false;
            }
        }

        public bool loadDataSource(string sTab, int iStart, int iEnd, string[] saColumns)
        {
            try
            {
                ImportExcelXLSLimit(sFileName, sTab, true, iStart, iEnd, saColumns);
                if (_ds.Tables.Count == 0)
                    return false;
                else
                    return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
