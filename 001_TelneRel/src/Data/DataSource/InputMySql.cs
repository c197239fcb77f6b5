/*
 * Reads the layout of every table of a MySQL database through MySqlManager and fills the inherited
 * DataSet. It supplies the three steps that InputSql.loadDataSource calls in turn: connectToDb,
 * readTables and closeConnection.
 */
using TelneRel.Data.DataSource.Interfaces_Abstract;
using TelneRel.Data.DbManager;
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;

namespace TelneRel.Data.DataSource
{
    public class InputMySql : InputSql
    {
        private MySqlManager _msManager;
        private string[] saTables;

        /// <summary>The server's port, 3306 unless set.</summary>
        public int iPort { get; set; }

        public InputMySql()
            : base()
        {
            _ds = new DataSet();
            _dt = new DataTable();
            iPort = 3306;
        }

        protected override void connectToDb()
        {
            try
            {
                _msManager = new MySqlManager();
                // OpenConnection gives the failure's message instead of throwing; it is reported
                // through the event, and readTables then finds no tables.
                string sError = _msManager.OpenConnection(_sHost, iPort, _sDbName, _sUname, _sPword);
                if (sError != "") OnConnectEvent(new Exception(sError));
            }
            catch (Exception eExcp)
            {
                OnConnectEvent(eExcp);
            }
        }

        protected override void readTables()
        {
            // Each table's reader is asked for GetSchemaTable, so every DataSet table holds one
            // row per column describing that column, not the table's data. Each table is then
            // renamed after its source table.
            saTables = _msManager.GetTables();
            int iCount = 0;
            DbDataReader dRead = null;
            foreach (string sTable in saTables)
            {
                // Names are quoted with backticks, with any backtick inside doubled, and a null
                // database name becomes empty.
                dRead = _msManager.ExecuteReader(@"Select * from `" + (_sDbName ?? string.Empty).Replace("`", "``") + @"`.`" + sTable.Replace("`", "``") + @"`");
                Console.WriteLine("Loaded " + sTable + " " + iCount.ToString());
                _ds.Tables.Add(dRead.GetSchemaTable());
                // iCount is the index of the table just added, as long as the DataSet started
                // empty.
                _ds.Tables[iCount].TableName = sTable;
                dRead.Dispose();
                iCount++;
            }
        }

        protected override void closeConnection()
        {
            _msManager.CloseConnection();
        }

        private void readSingleTable()
        {

        }
    }
}
