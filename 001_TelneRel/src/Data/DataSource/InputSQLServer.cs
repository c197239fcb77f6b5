/*
 * Reads the layout of every table of a SQL Server database through SqlServerManager and fills the
 * inherited DataSet. It supplies the three steps that InputSql.loadDataSource calls in turn:
 * connectToDb, readTables and closeConnection.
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
    public class InputSQLServer : InputSql
    {
        private SqlConnection _scConn;
        private SqlServerManager _ssManager;
        private string[] saTables;
        

        public InputSQLServer(string sDbkind)
            : base()
        {
            _ds = new DataSet();
            _dt = new DataTable();
        }


        protected override void connectToDb()
        {
            try
            {
                _ssManager = new SqlServerManager();

                // The port is fixed at 1433. A non-empty returned string is a failure message and
                // is reported through the event rather than thrown.
                string sError = _ssManager.OpenConnection(_sHost,1433,_sDbName,_sUname,_sPword);
                if (sError != "") OnConnectEvent(new Exception(sError));
                Console.WriteLine(_ssManager.IsConnected);
                
            }
            catch (Exception eExcp)
            {
                OnConnectEvent(eExcp);
            }
        }

        protected override void readTables()
        {            
            saTables = _ssManager.GetTables();
            int iCount = 0;
            DbDataReader dRead = null;
            foreach (string sTable in saTables)
            {                
                // The table name is quoted in brackets with any ] doubled, and it carries no
                // database prefix.
                dRead = _ssManager.ExecuteReader(@"Select * from [" + sTable.Replace("]", "]]") + @"]");

                // Tables with no reader are skipped. iCount only advances when a table is added,
                // so it keeps indexing the table just added. Each added table holds
                // GetSchemaTable's description of the columns, not data.
                if (dRead != null)
                {
                    Console.WriteLine("Loaded " + sTable + " " + iCount.ToString() + " " + _sDbName + " " + dRead.FieldCount.ToString());

                    _ds.Tables.Add(dRead.GetSchemaTable());
                    _ds.Tables[iCount].TableName = sTable;
                    dRead.Dispose();
                    iCount++;
                }
            }
        }

        /// <summary>
        /// Errors while closing are reported through the event as well.
        /// </summary>
        protected override void closeConnection()
        {
            try
            {
                _ssManager.CloseConnection();
            }
            catch (Exception eExcp)
            {
                OnConnectEvent(eExcp);
            }
        }

        private void readSingleTable()
        {

        }
        

    }
}
